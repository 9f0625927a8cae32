// Stands in for cExport of the CW2007Export COM server (ProgId CW2007Export.cExport), the VB6 server that
// exports a CAD assembly as its script says, reporting its progress through the __cExport events. No CAD
// host runs here, so it exports nothing: BeginExport reads the script file named by Name and reports what
// it read and its completion through ReportStatus, or reports an error and returns False when the file
// does not exist. Interfaces, IIDs, DispIds and the CLSID are those of 114's interop (Interop.CW2007Export).
namespace CW2007Export
{
    using System;
    using System.IO;
    using System.Runtime.InteropServices;

    [ComVisible(true), Guid("BF919BA1-C563-4EC7-BC0A-07FCEE9D67E4"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface _cExport
    {
        [DispId(1745027072)]
        void set_Name([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);

        [DispId(1745027072)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_Name();

        [DispId(1610809348)]
        bool BeginExport();
    }

    /// <summary>The outgoing event interface of cExport; the stand-in raises ReportStatus only.</summary>
    [ComVisible(true), Guid("A5906DE3-D1C7-490C-8613-FB498C93084C"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface __cExport
    {
        [DispId(7)]
        void ReportStatus([MarshalAs(UnmanagedType.BStr), In, Out] ref string status);
    }

    [ComVisible(false)]
    public delegate void ReportStatusEventHandler(ref string status);

    [ComVisible(true), Guid("5D806E75-C86D-41E6-9E43-70748C651A9A"), ProgId("CW2007Export.cExport")]
    [ClassInterface(ClassInterfaceType.None), ComSourceInterfaces(typeof(__cExport))]
    public class cExport : _cExport
    {
        private string _name;

        public event ReportStatusEventHandler ReportStatus;

        public void set_Name(ref string p0)
        {
            _name = p0;
        }

        public string get_Name()
        {
            return _name;
        }

        public bool BeginExport()
        {
            if (string.IsNullOrEmpty(_name) || !File.Exists(_name))
            {
                Report("Script not found: " + _name);
                return false;
            }
            Report("Reading script " + _name);
            int lineCount = File.ReadAllLines(_name).Length;
            Report(string.Format("Script read ({0} lines). Export finished.", lineCount));
            return true;
        }

        private void Report(string text)
        {
            ReportStatus?.Invoke(ref text);
        }
    }
}
