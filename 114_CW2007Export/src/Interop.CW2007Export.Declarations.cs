using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CW2007Export
{
    [ComImport, Guid("BF919BA1-C563-4EC7-BC0A-07FCEE9D67E4"), CoClass(typeof(cExportClass))]
    public interface cExport : _cExport, __cExport_Event
    {
    }

    [ComImport, Guid("66ECDC95-CB58-4DCF-ACB3-DE391E2A33B8"), CoClass(typeof(cStartupClass))]
    public interface cStartup : _cStartup
    {
    }

    [ComImport, Guid("60CC99B4-E4ED-46B3-96F8-9978A1B042DE"), CoClass(typeof(cErrorClass))]
    public interface cError : _cError
    {
    }

    [ComImport, Guid("991072E1-93FC-4E83-9574-63408554F4FA"), CoClass(typeof(cComponentDataClass))]
    public interface cComponentData : _cComponentData
    {
    }

    /// <summary>
    /// The outgoing event interface of cExport; its Guid is the one __cExport_EventProvider looks up.
    /// </summary>
    [ComImport, Guid("A5906DE3-D1C7-490C-8613-FB498C93084C"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface __cExport
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void BeginTraverseNotify();
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void StartTraverseNotify();
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void StartSubAssembly();
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void SubAssemblyFinished();
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void MainAssemblyFinished();
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void FinishTraverseNotify();
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void ReportStatus([MarshalAs(UnmanagedType.BStr), In, Out] ref string status);
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void ValidateComponent();
    }

    public delegate void __cExport_BeginTraverseNotifyEventHandler();
    public delegate void __cExport_StartTraverseNotifyEventHandler();
    public delegate void __cExport_StartSubAssemblyEventHandler();
    public delegate void __cExport_SubAssemblyFinishedEventHandler();
    public delegate void __cExport_MainAssemblyFinishedEventHandler();
    public delegate void __cExport_FinishTraverseNotifyEventHandler();
    public delegate void __cExport_ReportStatusEventHandler(ref string status);
    public delegate void __cExport_ValidateComponentEventHandler();

    [ComEventInterface(typeof(__cExport), typeof(__cExport_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface __cExport_Event
    {
        event __cExport_BeginTraverseNotifyEventHandler BeginTraverseNotify;
        event __cExport_StartTraverseNotifyEventHandler StartTraverseNotify;
        event __cExport_StartSubAssemblyEventHandler StartSubAssembly;
        event __cExport_SubAssemblyFinishedEventHandler SubAssemblyFinished;
        event __cExport_MainAssemblyFinishedEventHandler MainAssemblyFinished;
        event __cExport_FinishTraverseNotifyEventHandler FinishTraverseNotify;
        event __cExport_ReportStatusEventHandler ReportStatus;
        event __cExport_ValidateComponentEventHandler ValidateComponent;
    }

    /// <summary>
    /// The sink that __cExport_EventProvider advises on the server: one per listener, holding that listener's
    /// delegate and cookie, and calling the delegate when the server raises the event.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class __cExport_SinkHelper : __cExport
    {
        public int m_dwCookie;
        public __cExport_BeginTraverseNotifyEventHandler m_BeginTraverseNotifyDelegate;
        public __cExport_StartTraverseNotifyEventHandler m_StartTraverseNotifyDelegate;
        public __cExport_StartSubAssemblyEventHandler m_StartSubAssemblyDelegate;
        public __cExport_SubAssemblyFinishedEventHandler m_SubAssemblyFinishedDelegate;
        public __cExport_MainAssemblyFinishedEventHandler m_MainAssemblyFinishedDelegate;
        public __cExport_FinishTraverseNotifyEventHandler m_FinishTraverseNotifyDelegate;
        public __cExport_ReportStatusEventHandler m_ReportStatusDelegate;
        public __cExport_ValidateComponentEventHandler m_ValidateComponentDelegate;

        internal __cExport_SinkHelper()
        {
        }

        public void BeginTraverseNotify()
        {
            if (m_BeginTraverseNotifyDelegate != null) m_BeginTraverseNotifyDelegate();
        }

        public void StartTraverseNotify()
        {
            if (m_StartTraverseNotifyDelegate != null) m_StartTraverseNotifyDelegate();
        }

        public void StartSubAssembly()
        {
            if (m_StartSubAssemblyDelegate != null) m_StartSubAssemblyDelegate();
        }

        public void SubAssemblyFinished()
        {
            if (m_SubAssemblyFinishedDelegate != null) m_SubAssemblyFinishedDelegate();
        }

        public void MainAssemblyFinished()
        {
            if (m_MainAssemblyFinishedDelegate != null) m_MainAssemblyFinishedDelegate();
        }

        public void FinishTraverseNotify()
        {
            if (m_FinishTraverseNotifyDelegate != null) m_FinishTraverseNotifyDelegate();
        }

        public void ReportStatus(ref string status)
        {
            if (m_ReportStatusDelegate != null) m_ReportStatusDelegate(ref status);
        }

        public void ValidateComponent()
        {
            if (m_ValidateComponentDelegate != null) m_ValidateComponentDelegate();
        }
    }

    internal sealed partial class __cExport_EventProvider
    {
        event __cExport_BeginTraverseNotifyEventHandler __cExport_Event.BeginTraverseNotify { add { add_BeginTraverseNotify(value); } remove { remove_BeginTraverseNotify(value); } }
        event __cExport_StartTraverseNotifyEventHandler __cExport_Event.StartTraverseNotify { add { add_StartTraverseNotify(value); } remove { remove_StartTraverseNotify(value); } }
        event __cExport_StartSubAssemblyEventHandler __cExport_Event.StartSubAssembly { add { add_StartSubAssembly(value); } remove { remove_StartSubAssembly(value); } }
        event __cExport_SubAssemblyFinishedEventHandler __cExport_Event.SubAssemblyFinished { add { add_SubAssemblyFinished(value); } remove { remove_SubAssemblyFinished(value); } }
        event __cExport_MainAssemblyFinishedEventHandler __cExport_Event.MainAssemblyFinished { add { add_MainAssemblyFinished(value); } remove { remove_MainAssemblyFinished(value); } }
        event __cExport_FinishTraverseNotifyEventHandler __cExport_Event.FinishTraverseNotify { add { add_FinishTraverseNotify(value); } remove { remove_FinishTraverseNotify(value); } }
        event __cExport_ReportStatusEventHandler __cExport_Event.ReportStatus { add { add_ReportStatus(value); } remove { remove_ReportStatus(value); } }
        event __cExport_ValidateComponentEventHandler __cExport_Event.ValidateComponent { add { add_ValidateComponent(value); } remove { remove_ValidateComponent(value); } }
    }

    public partial class cExportClass
    {
        public virtual extern event __cExport_BeginTraverseNotifyEventHandler BeginTraverseNotify;
        public virtual extern event __cExport_StartTraverseNotifyEventHandler StartTraverseNotify;
        public virtual extern event __cExport_StartSubAssemblyEventHandler StartSubAssembly;
        public virtual extern event __cExport_SubAssemblyFinishedEventHandler SubAssemblyFinished;
        public virtual extern event __cExport_MainAssemblyFinishedEventHandler MainAssemblyFinished;
        public virtual extern event __cExport_FinishTraverseNotifyEventHandler FinishTraverseNotify;
        public virtual extern event __cExport_ReportStatusEventHandler ReportStatus;
        public virtual extern event __cExport_ValidateComponentEventHandler ValidateComponent;
    }
}
