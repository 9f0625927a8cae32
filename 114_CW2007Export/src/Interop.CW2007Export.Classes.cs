/*
 * Declares managed views of a COM automation server so .NET code can run an export, read
 * per-component data and inspect errors. The interfaces are dispatch interfaces, so each call goes
 * through IDispatch by the DispId on the member rather than by name or vtable slot. A startup
 * object holds a script path and exposes an Error object and an Export object. The export object
 * carries a name and its own BeginExport, and component data objects expose model properties and
 * string-keyed values. The coclass declarations have no bodies, and the runtime forwards each
 * extern member to the COM object.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using SldWorks;

namespace CW2007Export
{
	/// <summary>
	/// Dispatch interface for the startup object; its Error and Export properties hand back the
	/// other server objects, so callers can reach cError and cExport through an instance of this
	/// interface.
	/// </summary>
	[ComImport, Guid("EEDC4228-D4FE-48F8-BE1E-2D10DFA333CC"), TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface cStartup___v0
	{
		/// <summary>
		/// Returns nothing, so a failure during the run can only surface as a COM exception or
		/// through the Error property.
		/// </summary>
		[DispId(1610809348)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void BeginExport();
		/// <summary>
		/// The put and get for ScriptFullPath share DispId 1745027073, and the dispatcher tells
		/// them apart by invoke kind, not by number. The string travels by reference as a BSTR in
		/// both directions, so the server may overwrite the caller's variable.
		/// </summary>
		[DispId(1745027073)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_ScriptFullPath([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
		[DispId(1745027073)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_ScriptFullPath();
		/// <summary>
		/// Read-only with no setter, so callers can inspect the returned error object but cannot
		/// replace it.
		/// </summary>
		[DispId(1745027072)]
		cError Error
		{
			[return: MarshalAs(UnmanagedType.Interface)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027072)]
			get;
		}
		/// <summary>
		/// Read-only; yields the export object tied to this startup instance.
		/// </summary>
		[DispId(1745027077)]
		cExport Export
		{
			[return: MarshalAs(UnmanagedType.Interface)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027077)]
			get;
		}
	}

	/// <summary>
	/// DefaultMember("Item") together with the DispId 0 accessors makes Item the default property,
	/// so late-bound callers can index the object by a string name.
	/// </summary>
	[ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("6337DA54-AE68-412C-8436-7075AD332CE1"), DefaultMember("Item")]
	public interface cComponentData___v0
	{
		[DispId(1745027085)]
		bool IsPart
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027085)]
			get;
		}
		[DispId(1745027084)]
		bool IsAssembly
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027084)]
			get;
		}
		[DispId(1745027083)]
		bool IsCutListItem
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027083)]
			get;
		}
		[DispId(1745027082)]
		string Configuration
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027082)]
			get;
		}
		[DispId(1745027081)]
		double Mass
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027081)]
			get;
		}
		[DispId(1745027078)]
		string title
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027078)]
			get;
		}
		/// <summary>
		/// Looks up a value by name; strName goes in and out as a BSTR, so the server may change
		/// the caller's key variable.
		/// </summary>
		[DispId(0)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_Item([MarshalAs(UnmanagedType.BStr), In, Out] ref string strName);
		/// <summary>
		/// Stores p1 under strName; both strings are by-reference BSTRs and may be written back by
		/// the server.
		/// </summary>
		[DispId(0)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		void set_Item([MarshalAs(UnmanagedType.BStr), In, Out] ref string strName, [MarshalAs(UnmanagedType.BStr), In, Out] ref string p1);
		[DispId(1745027075)]
		short Level
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027075)]
			get;
		}
		[DispId(1745027073)]
		string PathName
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027073)]
			get;
		}
		/// <summary>
		/// count and Level are 16-bit values, so they top out at 32767; widen them before
		/// arithmetic that could go past that.
		/// </summary>
		[DispId(1745027072)]
		short count
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027072)]
			get;
		}
		/// <summary>
		/// The bool result is the only report of the outcome this signature gives, so callers
		/// should test it.
		/// </summary>
		[DispId(1610809364)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool SaveData();
		[DispId(1610809370)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void Activate();
		/// <summary>
		/// Warnings and Errors are marshaled as VARIANTs in both directions, so after the call they
		/// hold whatever the server wrote and must be unpacked as object. Optional lets them be
		/// left out.
		/// </summary>
		[DispId(1610809371)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool SaveAs([MarshalAs(UnmanagedType.BStr), In, Out] ref string FileName, [MarshalAs(UnmanagedType.Struct), In, Out, Optional] ref object Warnings, [MarshalAs(UnmanagedType.Struct), In, Out, Optional] ref object Errors);
		/// <summary>
		/// Returns the SldWorks ModelDoc2 interface, giving direct access to the model document
		/// beyond the properties declared here.
		/// </summary>
		[DispId(1745027105)]
		ModelDoc2 Model
		{
			[return: MarshalAs(UnmanagedType.Interface)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027105)]
			get;
		}
		/// <summary>
		/// Typed only as object because it arrives as a VARIANT, so the caller must check its
		/// runtime type before casting.
		/// </summary>
		[DispId(1745027103)]
		object PropertyNames
		{
			[return: MarshalAs(UnmanagedType.Struct)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027103)]
			get;
		}
		[DispId(1745027100)]
		string Key
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027100)]
			get;
		}
	}

	/// <summary>
	/// cExport___v1 and cExport___v0 declare the same DispIds and signatures but carry different
	/// interface GUIDs, so a cast to one succeeds only if the object answers QueryInterface for
	/// that GUID.
	/// </summary>
	[ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("AA16B9DB-C3A7-49ED-BDF9-1C0F743070D5")]
	public interface cExport___v1
	{
		[DispId(1745027073)]
		cError Error
		{
			[return: MarshalAs(UnmanagedType.Interface)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027073)]
			get;
		}
		[DispId(1745027072)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		void set_Name([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
		[DispId(1745027072)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_Name();
		/// <summary>
		/// Same DispId as cStartup's BeginExport, but here the server returns a bool the caller can
		/// test.
		/// </summary>
		[DispId(1610809348)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool BeginExport();
	}

	/// <summary>
	/// Matches cExport___v1 member for member; only the GUID differs.
	/// </summary>
	[ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("3BD267F1-F6AC-4249-BF6A-2FD8B2B99DE0")]
	public interface cExport___v0
	{
		[DispId(1745027073)]
		cError Error
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1745027073)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		[DispId(1745027072)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		void set_Name([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
		[DispId(1745027072)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_Name();
		[DispId(1610809348)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool BeginExport();
	}

	/// <summary>
	/// Creatable coclass for the startup object. ClassInterface None means no extra class interface
	/// is generated, so callers work through _cStartup or cStartup. Constructing it with new
	/// activates the COM class registered under this GUID, so that class must be registered on the
	/// machine or construction throws.
	/// </summary>
	[ComImport, Guid("DF9D7A2D-5073-4417-82B3-838FC7371947"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None)]
	public class cStartupClass : _cStartup, cStartup
	{
		/// <summary>
		/// extern with InternalCall and Runtime code type means there is no managed body; the CLR
		/// routes the call to the COM object.
		/// </summary>
		[DispId(1610809348)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void BeginExport();
		[DispId(1745027073)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void set_ScriptFullPath([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
		[DispId(1745027073)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_ScriptFullPath();
	}

	/// <summary>
	/// Coclass for component data; as on the interface, Item is its default member.
	/// </summary>
	[ComImport, Guid("6D7D6B94-B06D-465A-B791-7ECD846E4809"), ClassInterface(ClassInterfaceType.None), DefaultMember("Item")]
	public class cComponentDataClass : _cComponentData, cComponentData
	{
		[DispId(0)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_Item([MarshalAs(UnmanagedType.BStr), In, Out] ref string strName);
		[DispId(0)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void set_Item([MarshalAs(UnmanagedType.BStr), In, Out] ref string strName, [MarshalAs(UnmanagedType.BStr), In, Out] ref string p1);
		[DispId(1610809364)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern bool SaveData();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809370)]
		public virtual extern void Activate();
		[DispId(1610809371)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern bool SaveAs([MarshalAs(UnmanagedType.BStr), In, Out] ref string FileName, [MarshalAs(UnmanagedType.Struct), In, Out, Optional] ref object Warnings, [MarshalAs(UnmanagedType.Struct), In, Out, Optional] ref object Errors);
	}

	/// <summary>
	/// Coclass for the error object, holding Number, Source and Description, each as a get and put
	/// pair sharing one DispId.
	/// </summary>
	[ComImport, Guid("7943A48E-296E-499D-8AAE-C82B5310FF20"), ClassInterface(ClassInterfaceType.None)]
	public class cErrorClass : _cError, cError
	{
		[DispId(1745027074)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void set_Description([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
		[DispId(1745027074)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_Description();
		[DispId(1745027073)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void set_Source([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
		[DispId(1745027073)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_Source();
		/// <summary>
		/// Number is passed by reference as a 32-bit int, so the server may write back to the
		/// caller's variable.
		/// </summary>
		[DispId(1745027072)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void set_Number([In, Out] ref int p0);
		[DispId(1745027072)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern int get_Number();
		/// <summary>
		/// Takes no arguments and returns nothing; its effect on Number, Source and Description is
		/// decided by the server.
		/// </summary>
		[DispId(1610809347)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Clear();
	}

	[ComImport, Guid("5D806E75-C86D-41E6-9E43-70748C651A9A"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None), ComSourceInterfaces("CW2007Export.__cExport\0\0")]
	public partial class cExportClass : _cExport, cExport, __cExport_Event
	{
		/// <summary>
		/// cExportClass is partial and names __cExport as its COM event source, so the runtime can
		/// connect managed handlers, through __cExport_Event, to events the server raises. The
		/// double null ends the list of source interfaces in the attribute string.
		/// </summary>
		[DispId(1745027072)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void set_Name([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
		[DispId(1745027072)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_Name();
		/// <summary>
		/// Returns the bool result of the export run under the same DispId as the interface
		/// declarations.
		/// </summary>
		[DispId(1610809348)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern bool BeginExport();
	}
}
