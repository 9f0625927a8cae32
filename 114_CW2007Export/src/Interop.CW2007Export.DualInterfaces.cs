/*
 * Declares managed views of a COM type library so .NET code can call a COM server's objects. These
 * cover file and folder pickers, formatting, document open and save, keyed component data, error
 * records, export and startup. Each interface is ComImport with a fixed Guid, so the runtime
 * forwards every call to the COM object and runs no managed body. Strings cross as BSTRs and
 * object parameters as VARIANTs. Nearly every argument is in/out by reference, so the server may
 * rewrite the caller's variable. Only cAPIClass is declared as a creatable class.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CW2007Export
{
    /// <summary>
    /// _cAPI is the dual form, so early-bound callers go through its vtable, and FDispatchable lets
    /// late-bound IDispatch calls reach the same members by the DispIds below. Member order defines
    /// the vtable slots, so reordering or inserting members breaks early-bound calls.
    /// </summary>
    [Guid("82B27E4C-DA5A-4CCA-8592-1B6239717BEF")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface _cAPI
    {
        /// <summary>
        /// All four arguments are VARIANTs passed by reference, and the last two are optional; a C#
        /// caller that omits them gets the declared filter and extension defaults. Because the
        /// interface is ComImport, C# also accepts these arguments without ref and passes
        /// temporaries, so any value the server writes back is then discarded.
        /// </summary>
        [DispId(1610809346)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        string GetOpenFileName([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntFileName, [MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntInitDir, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue("Text files (*.txt)|*.txt")] ref object vntFilter, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue(".txt")] ref object vntDefExt);

        /// <summary>
        /// Has the same parameter shape and defaults as GetOpenFileName. The returned BSTR arrives
        /// as a managed string, and a null BSTR becomes null rather than an empty string.
        /// </summary>
        [DispId(1610809347)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        string GetSaveFileName([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntFileName, [MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntInitDir, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue("Text files (*.txt)|*.txt")] ref object vntFilter, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue(".txt")] ref object vntDefExt);

        /// <summary>
        /// The only argument is optional and has no declared default, so callers may invoke it with
        /// no arguments at all.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1610809348)]
        string DirectoryBrowser([MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object vntInitDir);

        /// <summary>
        /// Mixes a VARIANT expression with a BSTR format. strFormat is a ref string with no
        /// Optional attribute, so a caller must always supply it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809349)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Format([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntExpression, [MarshalAs(UnmanagedType.BStr)] [In] [Out] ref string strFormat);

        /// <summary>
        /// The return is marshaled as IDispatch, so the caller receives an untyped COM object to
        /// use through dynamic or reflection. Configuration becomes an empty string when omitted.
        /// Warnings and Errors are optional in/out VARIANTs the server can write into.
        /// </summary>
        [DispId(1610809350)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object OpenDoc([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object FileName, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue("")] ref object Configuration, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object Warnings, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object Errors);

        /// <summary>
        /// Document is a VARIANT, so the object returned by OpenDoc can be passed here as a plain
        /// object. Warnings and Errors follow the same optional in/out pattern as OpenDoc.
        /// </summary>
        [DispId(1610809351)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool SaveDocAs([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object Document, [MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object FileName, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object Warnings, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object Errors);

        /// <summary>
        /// DispIds must equal those in the server's type library, so this one is kept as declared
        /// rather than renumbered to follow the previous member.
        /// </summary>
        [DispId(1610809354)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetTickCount();
    }

    /// <summary>
    /// DefaultMember marks Item, at DispId 0 (DISPID_VALUE), as the default property, so late-bound
    /// clients can index the object without naming Item. In C#, the accessors appear only as the
    /// get_Item and set_Item methods below.
    /// </summary>
    [Guid("991072E1-93FC-4E83-9574-63408554F4FA")]
    [DefaultMember("Item")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface _cComponentData
    {
        /// <summary>
        /// The getter and setter share DispId 0. IDispatch tells them apart by the invoke kind,
        /// property get versus property put, not by the id.
        /// </summary>
        [DispId(0)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [SpecialName]
        string get_Item([MarshalAs(UnmanagedType.BStr)] [In] [Out] ref string strName);

        /// <summary>
        /// The new value is the second argument, p1; both the key and the value are BSTRs passed by
        /// reference.
        /// </summary>
        [DispId(0)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        void set_Item([MarshalAs(UnmanagedType.BStr)] [In] [Out] ref string strName, [MarshalAs(UnmanagedType.BStr)] [In] [Out] ref string p1);

        [DispId(1610809364)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool SaveData();

        [DispId(1610809370)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Activate();

        /// <summary>
        /// Unlike cAPI.SaveDocAs, the file name here is a BSTR rather than a VARIANT, so it must be
        /// a string. Warnings and Errors stay optional VARIANTs.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809371)]
        bool SaveAs([MarshalAs(UnmanagedType.BStr)] [In] [Out] ref string FileName, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object Warnings, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object Errors);
    }

    /// <summary>
    /// Each of Number, Source and Description is a setter and getter pair sharing one DispId, while
    /// Clear has its own id.
    /// </summary>
    [Guid("60CC99B4-E4ED-46B3-96F8-9978A1B042DE")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface _cError
    {
        /// <summary>
        /// Setters are declared before their getters; this order fixes the vtable slots and must
        /// match the server's layout.
        /// </summary>
        [DispId(1745027074)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        void set_Description([MarshalAs(UnmanagedType.BStr)] [In] [Out] ref string p0);

        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027074)]
        string get_Description();

        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027073)]
        void set_Source([MarshalAs(UnmanagedType.BStr)] [In] [Out] ref string p0);

        [DispId(1745027073)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_Source();

        /// <summary>
        /// The setter takes an int by reference, so a caller supplies an int variable or passes a
        /// value directly, as COM interop allows.
        /// </summary>
        [DispId(1745027072)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        void set_Number([In] [Out] ref int p0);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027072)]
        [SpecialName]
        int get_Number();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809347)]
        void Clear();
    }

    /// <summary>
    /// Holds a Name property pair and a BeginExport call that reports its outcome as a bool.
    /// </summary>
    [Guid("BF919BA1-C563-4EC7-BC0A-07FCEE9D67E4")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface _cExport
    {
        [DispId(1745027072)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        void set_Name([MarshalAs(UnmanagedType.BStr)] [In] [Out] ref string p0);

        [DispId(1745027072)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_Name();

        /// <summary>
        /// It shares its DispId and name with _cStartup.BeginExport but returns bool. The two sit
        /// on separate interfaces, so the ids do not clash.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809348)]
        bool BeginExport();
    }

    [Guid("66ECDC95-CB58-4DCF-ACB3-DE391E2A33B8")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface _cStartup
    {
        /// <summary>
        /// It returns nothing, so a failure can only surface as an HRESULT, which the interop layer
        /// turns into an exception.
        /// </summary>
        [DispId(1610809348)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void BeginExport();

        /// <summary>
        /// The ScriptFullPath setter and getter share one DispId, and the setter receives the new
        /// path as a ref string.
        /// </summary>
        [SpecialName]
        [DispId(1745027073)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_ScriptFullPath([MarshalAs(UnmanagedType.BStr)] [In] [Out] ref string p0);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027073)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ScriptFullPath();
    }

    /// <summary>
    /// cAPI carries only FHidden, without the dual and dispatchable flags. It still repeats every
    /// _cAPI member with the same DispIds, order and signatures, so cAPIClass can implement both
    /// with one set of methods.
    /// </summary>
    [Guid("85A840AB-B778-487B-859E-5AF01E3A7468")]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComImport]
    public interface cAPI
    {
        [DispId(1610809346)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        string GetOpenFileName([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntFileName, [MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntInitDir, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue("Text files (*.txt)|*.txt")] ref object vntFilter, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue(".txt")] ref object vntDefExt);

        [DispId(1610809347)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetSaveFileName([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntFileName, [MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntInitDir, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue("Text files (*.txt)|*.txt")] ref object vntFilter, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue(".txt")] ref object vntDefExt);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1610809348)]
        string DirectoryBrowser([MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object vntInitDir);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809349)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Format([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntExpression, [MarshalAs(UnmanagedType.BStr)] [In] [Out] ref string strFormat);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809350)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object OpenDoc([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object FileName, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue("")] ref object Configuration, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object Warnings, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object Errors);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809351)]
        bool SaveDocAs([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object Document, [MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object FileName, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object Warnings, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object Errors);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809354)]
        int GetTickCount();
    }

    /// <summary>
    /// Creating cAPIClass with new makes the runtime call CoCreateInstance with this Guid as the
    /// class id; if the server is not registered, construction throws a COMException.
    /// ClassInterface None generates no extra class interface, so the COM object is reached through
    /// _cAPI or cAPI.
    /// </summary>
    [ComImport]
    [Guid("BFA08849-4C36-43B1-AF77-547B58CAC7A8")]
    [ClassInterface(ClassInterfaceType.None)]
    public class cAPIClass : _cAPI, cAPI
    {
        /// <summary>
        /// extern with InternalCall means no managed body exists and each call is dispatched to the
        /// COM object. These signatures must stay identical to those in both interfaces, because
        /// each method implements both.
        /// </summary>
        [DispId(1610809346)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern string GetOpenFileName([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntFileName, [MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntInitDir, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue("Text files (*.txt)|*.txt")] ref object vntFilter, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue(".txt")] ref object vntDefExt);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809347)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetSaveFileName([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntFileName, [MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntInitDir, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue("Text files (*.txt)|*.txt")] ref object vntFilter, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue(".txt")] ref object vntDefExt);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809348)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string DirectoryBrowser([MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object vntInitDir);

        [DispId(1610809349)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern string Format([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object vntExpression, [MarshalAs(UnmanagedType.BStr)] [In] [Out] ref string strFormat);

        [DispId(1610809350)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern object OpenDoc([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object FileName, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] [DefaultParameterValue("")] ref object Configuration, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object Warnings, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object Errors);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809351)]
        public virtual extern bool SaveDocAs([MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object Document, [MarshalAs(UnmanagedType.Struct)] [In] [Out] ref object FileName, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object Warnings, [MarshalAs(UnmanagedType.Struct)] [In] [Out] [Optional] ref object Errors);

        /// <summary>
        /// This matches the last member of both interfaces. Adding a member to either interface
        /// needs a matching extern here, or cAPIClass no longer compiles.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809354)]
        public virtual extern int GetTickCount();
    }
}
