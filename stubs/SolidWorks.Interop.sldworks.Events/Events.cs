// Stands in for SolidWorks.Interop.sldworks (SolidWorks API): event delegates and event interfaces,
// and the event sources that the VB stand-in objects inherit to raise them.
using System;

namespace SolidWorks.Interop.sldworks
{
    public delegate int DSldWorksEvents_ActiveDocChangeNotifyEventHandler();
    public delegate int DSldWorksEvents_ActiveModelDocChangeNotifyEventHandler();
    public delegate int DSldWorksEvents_DestroyNotifyEventHandler();
    public delegate int DSldWorksEvents_OnIdleNotifyEventHandler();
    public delegate int DSldWorksEvents_FileNewNotify2EventHandler(object NewDoc, int DocType, string TemplateName);
    public delegate int DSldWorksEvents_FileOpenPreNotifyEventHandler(string FileName);
    public delegate int DSldWorksEvents_FileOpenPostNotifyEventHandler(string FileName);
    public delegate int DSldWorksEvents_FileOpenNotify2EventHandler(string FileName);
    public delegate int DSldWorksEvents_DocumentLoadNotify2EventHandler(string docTitle, string docPath);
    public delegate int DSldWorksEvents_FileCloseNotifyEventHandler(string FileName, int reason);
    public delegate int DSldWorksEvents_CommandOpenPreNotifyEventHandler(int Command, int UserCommand);
    public interface DSldWorksEvents_Event
    {
        event DSldWorksEvents_ActiveDocChangeNotifyEventHandler ActiveDocChangeNotify;
        event DSldWorksEvents_ActiveModelDocChangeNotifyEventHandler ActiveModelDocChangeNotify;
        event DSldWorksEvents_DestroyNotifyEventHandler DestroyNotify;
        event DSldWorksEvents_OnIdleNotifyEventHandler OnIdleNotify;
        event DSldWorksEvents_FileNewNotify2EventHandler FileNewNotify2;
        event DSldWorksEvents_FileOpenPreNotifyEventHandler FileOpenPreNotify;
        event DSldWorksEvents_FileOpenPostNotifyEventHandler FileOpenPostNotify;
        event DSldWorksEvents_FileOpenNotify2EventHandler FileOpenNotify2;
        event DSldWorksEvents_DocumentLoadNotify2EventHandler DocumentLoadNotify2;
        event DSldWorksEvents_FileCloseNotifyEventHandler FileCloseNotify;
        event DSldWorksEvents_CommandOpenPreNotifyEventHandler CommandOpenPreNotify;
    }

    public delegate int DPartDocEvents_DestroyNotifyEventHandler();
    public delegate int DPartDocEvents_DestroyNotify2EventHandler(int DestroyType);
    public delegate int DPartDocEvents_FileSaveAsNotify2EventHandler(string FileName);
    public delegate int DPartDocEvents_FileSavePostNotifyEventHandler(int saveType, string FileName);
    public delegate int DPartDocEvents_FileSavePostCancelNotifyEventHandler();
    public delegate int DPartDocEvents_NewSelectionNotifyEventHandler();
    public delegate int DPartDocEvents_ClearSelectionsNotifyEventHandler();
    public delegate int DPartDocEvents_RegenPostNotifyEventHandler();
    public delegate int DPartDocEvents_ActiveConfigChangePostNotifyEventHandler();
    public delegate int DPartDocEvents_RenameItemNotifyEventHandler(int entityType, string oldName, string newName);
    public delegate int DPartDocEvents_AddCustomPropertyNotifyEventHandler(string propName, string Configuration, string Value, int valueType);
    public delegate int DPartDocEvents_ChangeCustomPropertyNotifyEventHandler(string propName, string Configuration, string oldValue, string NewValue, int valueType);
    public delegate int DPartDocEvents_DeleteCustomPropertyNotifyEventHandler(string propName, string Configuration, string Value, int valueType);
    public interface DPartDocEvents_Event
    {
        event DPartDocEvents_DeleteCustomPropertyNotifyEventHandler DeleteCustomPropertyNotify;
        event DPartDocEvents_ChangeCustomPropertyNotifyEventHandler ChangeCustomPropertyNotify;
        event DPartDocEvents_AddCustomPropertyNotifyEventHandler AddCustomPropertyNotify;
        event DPartDocEvents_RenameItemNotifyEventHandler RenameItemNotify;
        event DPartDocEvents_ActiveConfigChangePostNotifyEventHandler ActiveConfigChangePostNotify;
        event DPartDocEvents_RegenPostNotifyEventHandler RegenPostNotify;
        event DPartDocEvents_DestroyNotifyEventHandler DestroyNotify;
        event DPartDocEvents_DestroyNotify2EventHandler DestroyNotify2;
        event DPartDocEvents_FileSaveAsNotify2EventHandler FileSaveAsNotify2;
        event DPartDocEvents_FileSavePostNotifyEventHandler FileSavePostNotify;
        event DPartDocEvents_FileSavePostCancelNotifyEventHandler FileSavePostCancelNotify;
        event DPartDocEvents_NewSelectionNotifyEventHandler NewSelectionNotify;
        event DPartDocEvents_ClearSelectionsNotifyEventHandler ClearSelectionsNotify;
    }

    public delegate int DAssemblyDocEvents_DestroyNotifyEventHandler();
    public delegate int DAssemblyDocEvents_DestroyNotify2EventHandler(int DestroyType);
    public delegate int DAssemblyDocEvents_FileSaveAsNotify2EventHandler(string FileName);
    public delegate int DAssemblyDocEvents_FileSavePostNotifyEventHandler(int saveType, string FileName);
    public delegate int DAssemblyDocEvents_FileSavePostCancelNotifyEventHandler();
    public delegate int DAssemblyDocEvents_NewSelectionNotifyEventHandler();
    public delegate int DAssemblyDocEvents_ClearSelectionsNotifyEventHandler();
    public delegate int DAssemblyDocEvents_RegenPostNotifyEventHandler();
    public delegate int DAssemblyDocEvents_ActiveConfigChangePostNotifyEventHandler();
    public delegate int DAssemblyDocEvents_RenameItemNotifyEventHandler(int entityType, string oldName, string newName);
    public delegate int DAssemblyDocEvents_AddCustomPropertyNotifyEventHandler(string propName, string Configuration, string Value, int valueType);
    public delegate int DAssemblyDocEvents_ChangeCustomPropertyNotifyEventHandler(string propName, string Configuration, string oldValue, string NewValue, int valueType);
    public delegate int DAssemblyDocEvents_DeleteCustomPropertyNotifyEventHandler(string propName, string Configuration, string Value, int valueType);
    public interface DAssemblyDocEvents_Event
    {
        event DAssemblyDocEvents_DeleteCustomPropertyNotifyEventHandler DeleteCustomPropertyNotify;
        event DAssemblyDocEvents_ChangeCustomPropertyNotifyEventHandler ChangeCustomPropertyNotify;
        event DAssemblyDocEvents_AddCustomPropertyNotifyEventHandler AddCustomPropertyNotify;
        event DAssemblyDocEvents_RenameItemNotifyEventHandler RenameItemNotify;
        event DAssemblyDocEvents_ActiveConfigChangePostNotifyEventHandler ActiveConfigChangePostNotify;
        event DAssemblyDocEvents_RegenPostNotifyEventHandler RegenPostNotify;
        event DAssemblyDocEvents_DestroyNotifyEventHandler DestroyNotify;
        event DAssemblyDocEvents_DestroyNotify2EventHandler DestroyNotify2;
        event DAssemblyDocEvents_FileSaveAsNotify2EventHandler FileSaveAsNotify2;
        event DAssemblyDocEvents_FileSavePostNotifyEventHandler FileSavePostNotify;
        event DAssemblyDocEvents_FileSavePostCancelNotifyEventHandler FileSavePostCancelNotify;
        event DAssemblyDocEvents_NewSelectionNotifyEventHandler NewSelectionNotify;
        event DAssemblyDocEvents_ClearSelectionsNotifyEventHandler ClearSelectionsNotify;
    }

    public delegate int DDrawingDocEvents_DestroyNotifyEventHandler();
    public delegate int DDrawingDocEvents_DestroyNotify2EventHandler(int DestroyType);
    public delegate int DDrawingDocEvents_FileSaveAsNotify2EventHandler(string FileName);
    public delegate int DDrawingDocEvents_FileSavePostNotifyEventHandler(int saveType, string FileName);
    public delegate int DDrawingDocEvents_FileSavePostCancelNotifyEventHandler();
    public delegate int DDrawingDocEvents_NewSelectionNotifyEventHandler();
    public delegate int DDrawingDocEvents_ClearSelectionsNotifyEventHandler();
    public delegate int DDrawingDocEvents_RegenPostNotifyEventHandler();
    public delegate int DDrawingDocEvents_RenameItemNotifyEventHandler(int entityType, string oldName, string newName);
    public delegate int DDrawingDocEvents_AddCustomPropertyNotifyEventHandler(string propName, string Configuration, string Value, int valueType);
    public delegate int DDrawingDocEvents_ChangeCustomPropertyNotifyEventHandler(string propName, string Configuration, string oldValue, string NewValue, int valueType);
    public delegate int DDrawingDocEvents_DeleteCustomPropertyNotifyEventHandler(string propName, string Configuration, string Value, int valueType);
    public interface DDrawingDocEvents_Event
    {
        event DDrawingDocEvents_DeleteCustomPropertyNotifyEventHandler DeleteCustomPropertyNotify;
        event DDrawingDocEvents_ChangeCustomPropertyNotifyEventHandler ChangeCustomPropertyNotify;
        event DDrawingDocEvents_AddCustomPropertyNotifyEventHandler AddCustomPropertyNotify;
        event DDrawingDocEvents_RenameItemNotifyEventHandler RenameItemNotify;
        event DDrawingDocEvents_RegenPostNotifyEventHandler RegenPostNotify;
        event DDrawingDocEvents_DestroyNotifyEventHandler DestroyNotify;
        event DDrawingDocEvents_DestroyNotify2EventHandler DestroyNotify2;
        event DDrawingDocEvents_FileSaveAsNotify2EventHandler FileSaveAsNotify2;
        event DDrawingDocEvents_FileSavePostNotifyEventHandler FileSavePostNotify;
        event DDrawingDocEvents_FileSavePostCancelNotifyEventHandler FileSavePostCancelNotify;
        event DDrawingDocEvents_NewSelectionNotifyEventHandler NewSelectionNotify;
        event DDrawingDocEvents_ClearSelectionsNotifyEventHandler ClearSelectionsNotify;
    }

    public delegate int DTaskpaneViewEvents_TaskPaneActivateNotifyEventHandler();
    public delegate int DTaskpaneViewEvents_TaskPaneDeactivateNotifyEventHandler();
    public interface DTaskpaneViewEvents_Event
    {
        event DTaskpaneViewEvents_TaskPaneActivateNotifyEventHandler TaskPaneActivateNotify;
        event DTaskpaneViewEvents_TaskPaneDeactivateNotifyEventHandler TaskPaneDeactivateNotify;
    }

}

namespace SolidWorks.Interop.sldworks.StandIn
{
    /// <summary>Raises the DSldWorksEvents events of a stand-in object.</summary>
    public abstract class SldWorksEventSource : DSldWorksEvents_Event
    {
        public event DSldWorksEvents_ActiveDocChangeNotifyEventHandler ActiveDocChangeNotify;
        protected internal void RaiseActiveDocChangeNotify() { ActiveDocChangeNotify?.Invoke(); }
        public event DSldWorksEvents_ActiveModelDocChangeNotifyEventHandler ActiveModelDocChangeNotify;
        protected internal void RaiseActiveModelDocChangeNotify() { ActiveModelDocChangeNotify?.Invoke(); }
        public event DSldWorksEvents_DestroyNotifyEventHandler DestroyNotify;
        protected internal void RaiseDestroyNotify() { DestroyNotify?.Invoke(); }
        public event DSldWorksEvents_OnIdleNotifyEventHandler OnIdleNotify;
        protected internal void RaiseOnIdleNotify() { OnIdleNotify?.Invoke(); }
        public event DSldWorksEvents_FileNewNotify2EventHandler FileNewNotify2;
        protected internal void RaiseFileNewNotify2(object NewDoc, int DocType, string TemplateName) { FileNewNotify2?.Invoke(NewDoc, DocType, TemplateName); }
        public event DSldWorksEvents_FileOpenPreNotifyEventHandler FileOpenPreNotify;
        protected internal void RaiseFileOpenPreNotify(string FileName) { FileOpenPreNotify?.Invoke(FileName); }
        public event DSldWorksEvents_FileOpenPostNotifyEventHandler FileOpenPostNotify;
        protected internal void RaiseFileOpenPostNotify(string FileName) { FileOpenPostNotify?.Invoke(FileName); }
        public event DSldWorksEvents_FileOpenNotify2EventHandler FileOpenNotify2;
        protected internal void RaiseFileOpenNotify2(string FileName) { FileOpenNotify2?.Invoke(FileName); }
        public event DSldWorksEvents_DocumentLoadNotify2EventHandler DocumentLoadNotify2;
        protected internal void RaiseDocumentLoadNotify2(string docTitle, string docPath) { DocumentLoadNotify2?.Invoke(docTitle, docPath); }
        public event DSldWorksEvents_FileCloseNotifyEventHandler FileCloseNotify;
        protected internal void RaiseFileCloseNotify(string FileName, int reason) { FileCloseNotify?.Invoke(FileName, reason); }
        public event DSldWorksEvents_CommandOpenPreNotifyEventHandler CommandOpenPreNotify;
        protected internal void RaiseCommandOpenPreNotify(int Command, int UserCommand) { CommandOpenPreNotify?.Invoke(Command, UserCommand); }
    }
    /// <summary>Raises the DTaskpaneViewEvents events of a stand-in object.</summary>
    public abstract class TaskpaneViewEventSource : DTaskpaneViewEvents_Event
    {
        public event DTaskpaneViewEvents_TaskPaneActivateNotifyEventHandler TaskPaneActivateNotify;
        protected internal void RaiseTaskPaneActivateNotify() { TaskPaneActivateNotify?.Invoke(); }
        public event DTaskpaneViewEvents_TaskPaneDeactivateNotifyEventHandler TaskPaneDeactivateNotify;
        protected internal void RaiseTaskPaneDeactivateNotify() { TaskPaneDeactivateNotify?.Invoke(); }
    }
    /// <summary>Raises the DPartDocEvents, DAssemblyDocEvents or DDrawingDocEvents events of a stand-in document.</summary>
    public abstract class DocumentEventSource : DPartDocEvents_Event, DAssemblyDocEvents_Event, DDrawingDocEvents_Event
    {
        private DPartDocEvents_DestroyNotifyEventHandler _PartDocDestroyNotify;
        event DPartDocEvents_DestroyNotifyEventHandler DPartDocEvents_Event.DestroyNotify { add { _PartDocDestroyNotify += value; } remove { _PartDocDestroyNotify -= value; } }
        private DAssemblyDocEvents_DestroyNotifyEventHandler _AssemblyDocDestroyNotify;
        event DAssemblyDocEvents_DestroyNotifyEventHandler DAssemblyDocEvents_Event.DestroyNotify { add { _AssemblyDocDestroyNotify += value; } remove { _AssemblyDocDestroyNotify -= value; } }
        private DDrawingDocEvents_DestroyNotifyEventHandler _DrawingDocDestroyNotify;
        event DDrawingDocEvents_DestroyNotifyEventHandler DDrawingDocEvents_Event.DestroyNotify { add { _DrawingDocDestroyNotify += value; } remove { _DrawingDocDestroyNotify -= value; } }
        protected internal void RaiseDestroyNotify() { _PartDocDestroyNotify?.Invoke(); _AssemblyDocDestroyNotify?.Invoke(); _DrawingDocDestroyNotify?.Invoke(); }
        private DPartDocEvents_DestroyNotify2EventHandler _PartDocDestroyNotify2;
        event DPartDocEvents_DestroyNotify2EventHandler DPartDocEvents_Event.DestroyNotify2 { add { _PartDocDestroyNotify2 += value; } remove { _PartDocDestroyNotify2 -= value; } }
        private DAssemblyDocEvents_DestroyNotify2EventHandler _AssemblyDocDestroyNotify2;
        event DAssemblyDocEvents_DestroyNotify2EventHandler DAssemblyDocEvents_Event.DestroyNotify2 { add { _AssemblyDocDestroyNotify2 += value; } remove { _AssemblyDocDestroyNotify2 -= value; } }
        private DDrawingDocEvents_DestroyNotify2EventHandler _DrawingDocDestroyNotify2;
        event DDrawingDocEvents_DestroyNotify2EventHandler DDrawingDocEvents_Event.DestroyNotify2 { add { _DrawingDocDestroyNotify2 += value; } remove { _DrawingDocDestroyNotify2 -= value; } }
        protected internal void RaiseDestroyNotify2(int DestroyType) { _PartDocDestroyNotify2?.Invoke(DestroyType); _AssemblyDocDestroyNotify2?.Invoke(DestroyType); _DrawingDocDestroyNotify2?.Invoke(DestroyType); }
        private DPartDocEvents_FileSaveAsNotify2EventHandler _PartDocFileSaveAsNotify2;
        event DPartDocEvents_FileSaveAsNotify2EventHandler DPartDocEvents_Event.FileSaveAsNotify2 { add { _PartDocFileSaveAsNotify2 += value; } remove { _PartDocFileSaveAsNotify2 -= value; } }
        private DAssemblyDocEvents_FileSaveAsNotify2EventHandler _AssemblyDocFileSaveAsNotify2;
        event DAssemblyDocEvents_FileSaveAsNotify2EventHandler DAssemblyDocEvents_Event.FileSaveAsNotify2 { add { _AssemblyDocFileSaveAsNotify2 += value; } remove { _AssemblyDocFileSaveAsNotify2 -= value; } }
        private DDrawingDocEvents_FileSaveAsNotify2EventHandler _DrawingDocFileSaveAsNotify2;
        event DDrawingDocEvents_FileSaveAsNotify2EventHandler DDrawingDocEvents_Event.FileSaveAsNotify2 { add { _DrawingDocFileSaveAsNotify2 += value; } remove { _DrawingDocFileSaveAsNotify2 -= value; } }
        protected internal void RaiseFileSaveAsNotify2(string FileName) { _PartDocFileSaveAsNotify2?.Invoke(FileName); _AssemblyDocFileSaveAsNotify2?.Invoke(FileName); _DrawingDocFileSaveAsNotify2?.Invoke(FileName); }
        private DPartDocEvents_FileSavePostNotifyEventHandler _PartDocFileSavePostNotify;
        event DPartDocEvents_FileSavePostNotifyEventHandler DPartDocEvents_Event.FileSavePostNotify { add { _PartDocFileSavePostNotify += value; } remove { _PartDocFileSavePostNotify -= value; } }
        private DAssemblyDocEvents_FileSavePostNotifyEventHandler _AssemblyDocFileSavePostNotify;
        event DAssemblyDocEvents_FileSavePostNotifyEventHandler DAssemblyDocEvents_Event.FileSavePostNotify { add { _AssemblyDocFileSavePostNotify += value; } remove { _AssemblyDocFileSavePostNotify -= value; } }
        private DDrawingDocEvents_FileSavePostNotifyEventHandler _DrawingDocFileSavePostNotify;
        event DDrawingDocEvents_FileSavePostNotifyEventHandler DDrawingDocEvents_Event.FileSavePostNotify { add { _DrawingDocFileSavePostNotify += value; } remove { _DrawingDocFileSavePostNotify -= value; } }
        protected internal void RaiseFileSavePostNotify(int saveType, string FileName) { _PartDocFileSavePostNotify?.Invoke(saveType, FileName); _AssemblyDocFileSavePostNotify?.Invoke(saveType, FileName); _DrawingDocFileSavePostNotify?.Invoke(saveType, FileName); }
        private DPartDocEvents_FileSavePostCancelNotifyEventHandler _PartDocFileSavePostCancelNotify;
        event DPartDocEvents_FileSavePostCancelNotifyEventHandler DPartDocEvents_Event.FileSavePostCancelNotify { add { _PartDocFileSavePostCancelNotify += value; } remove { _PartDocFileSavePostCancelNotify -= value; } }
        private DAssemblyDocEvents_FileSavePostCancelNotifyEventHandler _AssemblyDocFileSavePostCancelNotify;
        event DAssemblyDocEvents_FileSavePostCancelNotifyEventHandler DAssemblyDocEvents_Event.FileSavePostCancelNotify { add { _AssemblyDocFileSavePostCancelNotify += value; } remove { _AssemblyDocFileSavePostCancelNotify -= value; } }
        private DDrawingDocEvents_FileSavePostCancelNotifyEventHandler _DrawingDocFileSavePostCancelNotify;
        event DDrawingDocEvents_FileSavePostCancelNotifyEventHandler DDrawingDocEvents_Event.FileSavePostCancelNotify { add { _DrawingDocFileSavePostCancelNotify += value; } remove { _DrawingDocFileSavePostCancelNotify -= value; } }
        protected internal void RaiseFileSavePostCancelNotify() { _PartDocFileSavePostCancelNotify?.Invoke(); _AssemblyDocFileSavePostCancelNotify?.Invoke(); _DrawingDocFileSavePostCancelNotify?.Invoke(); }
        private DPartDocEvents_NewSelectionNotifyEventHandler _PartDocNewSelectionNotify;
        event DPartDocEvents_NewSelectionNotifyEventHandler DPartDocEvents_Event.NewSelectionNotify { add { _PartDocNewSelectionNotify += value; } remove { _PartDocNewSelectionNotify -= value; } }
        private DAssemblyDocEvents_NewSelectionNotifyEventHandler _AssemblyDocNewSelectionNotify;
        event DAssemblyDocEvents_NewSelectionNotifyEventHandler DAssemblyDocEvents_Event.NewSelectionNotify { add { _AssemblyDocNewSelectionNotify += value; } remove { _AssemblyDocNewSelectionNotify -= value; } }
        private DDrawingDocEvents_NewSelectionNotifyEventHandler _DrawingDocNewSelectionNotify;
        event DDrawingDocEvents_NewSelectionNotifyEventHandler DDrawingDocEvents_Event.NewSelectionNotify { add { _DrawingDocNewSelectionNotify += value; } remove { _DrawingDocNewSelectionNotify -= value; } }
        protected internal void RaiseNewSelectionNotify() { _PartDocNewSelectionNotify?.Invoke(); _AssemblyDocNewSelectionNotify?.Invoke(); _DrawingDocNewSelectionNotify?.Invoke(); }
        private DPartDocEvents_ClearSelectionsNotifyEventHandler _PartDocClearSelectionsNotify;
        event DPartDocEvents_ClearSelectionsNotifyEventHandler DPartDocEvents_Event.ClearSelectionsNotify { add { _PartDocClearSelectionsNotify += value; } remove { _PartDocClearSelectionsNotify -= value; } }
        private DAssemblyDocEvents_ClearSelectionsNotifyEventHandler _AssemblyDocClearSelectionsNotify;
        event DAssemblyDocEvents_ClearSelectionsNotifyEventHandler DAssemblyDocEvents_Event.ClearSelectionsNotify { add { _AssemblyDocClearSelectionsNotify += value; } remove { _AssemblyDocClearSelectionsNotify -= value; } }
        private DDrawingDocEvents_ClearSelectionsNotifyEventHandler _DrawingDocClearSelectionsNotify;
        event DDrawingDocEvents_ClearSelectionsNotifyEventHandler DDrawingDocEvents_Event.ClearSelectionsNotify { add { _DrawingDocClearSelectionsNotify += value; } remove { _DrawingDocClearSelectionsNotify -= value; } }
        protected internal void RaiseClearSelectionsNotify() { _PartDocClearSelectionsNotify?.Invoke(); _AssemblyDocClearSelectionsNotify?.Invoke(); _DrawingDocClearSelectionsNotify?.Invoke(); }
        private DPartDocEvents_DeleteCustomPropertyNotifyEventHandler _PartDocDeleteCustomPropertyNotify;
        event DPartDocEvents_DeleteCustomPropertyNotifyEventHandler DPartDocEvents_Event.DeleteCustomPropertyNotify { add { _PartDocDeleteCustomPropertyNotify += value; } remove { _PartDocDeleteCustomPropertyNotify -= value; } }
        private DAssemblyDocEvents_DeleteCustomPropertyNotifyEventHandler _AssemblyDocDeleteCustomPropertyNotify;
        event DAssemblyDocEvents_DeleteCustomPropertyNotifyEventHandler DAssemblyDocEvents_Event.DeleteCustomPropertyNotify { add { _AssemblyDocDeleteCustomPropertyNotify += value; } remove { _AssemblyDocDeleteCustomPropertyNotify -= value; } }
        private DDrawingDocEvents_DeleteCustomPropertyNotifyEventHandler _DrawingDocDeleteCustomPropertyNotify;
        event DDrawingDocEvents_DeleteCustomPropertyNotifyEventHandler DDrawingDocEvents_Event.DeleteCustomPropertyNotify { add { _DrawingDocDeleteCustomPropertyNotify += value; } remove { _DrawingDocDeleteCustomPropertyNotify -= value; } }
        protected internal void RaiseDeleteCustomPropertyNotify(string propName, string Configuration, string Value, int valueType) { _PartDocDeleteCustomPropertyNotify?.Invoke(propName, Configuration, Value, valueType); _AssemblyDocDeleteCustomPropertyNotify?.Invoke(propName, Configuration, Value, valueType); _DrawingDocDeleteCustomPropertyNotify?.Invoke(propName, Configuration, Value, valueType); }
        private DPartDocEvents_ChangeCustomPropertyNotifyEventHandler _PartDocChangeCustomPropertyNotify;
        event DPartDocEvents_ChangeCustomPropertyNotifyEventHandler DPartDocEvents_Event.ChangeCustomPropertyNotify { add { _PartDocChangeCustomPropertyNotify += value; } remove { _PartDocChangeCustomPropertyNotify -= value; } }
        private DAssemblyDocEvents_ChangeCustomPropertyNotifyEventHandler _AssemblyDocChangeCustomPropertyNotify;
        event DAssemblyDocEvents_ChangeCustomPropertyNotifyEventHandler DAssemblyDocEvents_Event.ChangeCustomPropertyNotify { add { _AssemblyDocChangeCustomPropertyNotify += value; } remove { _AssemblyDocChangeCustomPropertyNotify -= value; } }
        private DDrawingDocEvents_ChangeCustomPropertyNotifyEventHandler _DrawingDocChangeCustomPropertyNotify;
        event DDrawingDocEvents_ChangeCustomPropertyNotifyEventHandler DDrawingDocEvents_Event.ChangeCustomPropertyNotify { add { _DrawingDocChangeCustomPropertyNotify += value; } remove { _DrawingDocChangeCustomPropertyNotify -= value; } }
        protected internal void RaiseChangeCustomPropertyNotify(string propName, string Configuration, string oldValue, string NewValue, int valueType) { _PartDocChangeCustomPropertyNotify?.Invoke(propName, Configuration, oldValue, NewValue, valueType); _AssemblyDocChangeCustomPropertyNotify?.Invoke(propName, Configuration, oldValue, NewValue, valueType); _DrawingDocChangeCustomPropertyNotify?.Invoke(propName, Configuration, oldValue, NewValue, valueType); }
        private DPartDocEvents_AddCustomPropertyNotifyEventHandler _PartDocAddCustomPropertyNotify;
        event DPartDocEvents_AddCustomPropertyNotifyEventHandler DPartDocEvents_Event.AddCustomPropertyNotify { add { _PartDocAddCustomPropertyNotify += value; } remove { _PartDocAddCustomPropertyNotify -= value; } }
        private DAssemblyDocEvents_AddCustomPropertyNotifyEventHandler _AssemblyDocAddCustomPropertyNotify;
        event DAssemblyDocEvents_AddCustomPropertyNotifyEventHandler DAssemblyDocEvents_Event.AddCustomPropertyNotify { add { _AssemblyDocAddCustomPropertyNotify += value; } remove { _AssemblyDocAddCustomPropertyNotify -= value; } }
        private DDrawingDocEvents_AddCustomPropertyNotifyEventHandler _DrawingDocAddCustomPropertyNotify;
        event DDrawingDocEvents_AddCustomPropertyNotifyEventHandler DDrawingDocEvents_Event.AddCustomPropertyNotify { add { _DrawingDocAddCustomPropertyNotify += value; } remove { _DrawingDocAddCustomPropertyNotify -= value; } }
        protected internal void RaiseAddCustomPropertyNotify(string propName, string Configuration, string Value, int valueType) { _PartDocAddCustomPropertyNotify?.Invoke(propName, Configuration, Value, valueType); _AssemblyDocAddCustomPropertyNotify?.Invoke(propName, Configuration, Value, valueType); _DrawingDocAddCustomPropertyNotify?.Invoke(propName, Configuration, Value, valueType); }
        private DPartDocEvents_RenameItemNotifyEventHandler _PartDocRenameItemNotify;
        event DPartDocEvents_RenameItemNotifyEventHandler DPartDocEvents_Event.RenameItemNotify { add { _PartDocRenameItemNotify += value; } remove { _PartDocRenameItemNotify -= value; } }
        private DAssemblyDocEvents_RenameItemNotifyEventHandler _AssemblyDocRenameItemNotify;
        event DAssemblyDocEvents_RenameItemNotifyEventHandler DAssemblyDocEvents_Event.RenameItemNotify { add { _AssemblyDocRenameItemNotify += value; } remove { _AssemblyDocRenameItemNotify -= value; } }
        private DDrawingDocEvents_RenameItemNotifyEventHandler _DrawingDocRenameItemNotify;
        event DDrawingDocEvents_RenameItemNotifyEventHandler DDrawingDocEvents_Event.RenameItemNotify { add { _DrawingDocRenameItemNotify += value; } remove { _DrawingDocRenameItemNotify -= value; } }
        protected internal void RaiseRenameItemNotify(int entityType, string oldName, string newName) { _PartDocRenameItemNotify?.Invoke(entityType, oldName, newName); _AssemblyDocRenameItemNotify?.Invoke(entityType, oldName, newName); _DrawingDocRenameItemNotify?.Invoke(entityType, oldName, newName); }
        private DPartDocEvents_ActiveConfigChangePostNotifyEventHandler _PartDocActiveConfigChangePostNotify;
        event DPartDocEvents_ActiveConfigChangePostNotifyEventHandler DPartDocEvents_Event.ActiveConfigChangePostNotify { add { _PartDocActiveConfigChangePostNotify += value; } remove { _PartDocActiveConfigChangePostNotify -= value; } }
        private DAssemblyDocEvents_ActiveConfigChangePostNotifyEventHandler _AssemblyDocActiveConfigChangePostNotify;
        event DAssemblyDocEvents_ActiveConfigChangePostNotifyEventHandler DAssemblyDocEvents_Event.ActiveConfigChangePostNotify { add { _AssemblyDocActiveConfigChangePostNotify += value; } remove { _AssemblyDocActiveConfigChangePostNotify -= value; } }
        protected internal void RaiseActiveConfigChangePostNotify() { _PartDocActiveConfigChangePostNotify?.Invoke(); _AssemblyDocActiveConfigChangePostNotify?.Invoke(); }
        private DPartDocEvents_RegenPostNotifyEventHandler _PartDocRegenPostNotify;
        event DPartDocEvents_RegenPostNotifyEventHandler DPartDocEvents_Event.RegenPostNotify { add { _PartDocRegenPostNotify += value; } remove { _PartDocRegenPostNotify -= value; } }
        private DAssemblyDocEvents_RegenPostNotifyEventHandler _AssemblyDocRegenPostNotify;
        event DAssemblyDocEvents_RegenPostNotifyEventHandler DAssemblyDocEvents_Event.RegenPostNotify { add { _AssemblyDocRegenPostNotify += value; } remove { _AssemblyDocRegenPostNotify -= value; } }
        private DDrawingDocEvents_RegenPostNotifyEventHandler _DrawingDocRegenPostNotify;
        event DDrawingDocEvents_RegenPostNotifyEventHandler DDrawingDocEvents_Event.RegenPostNotify { add { _DrawingDocRegenPostNotify += value; } remove { _DrawingDocRegenPostNotify -= value; } }
        protected internal void RaiseRegenPostNotify() { _PartDocRegenPostNotify?.Invoke(); _AssemblyDocRegenPostNotify?.Invoke(); _DrawingDocRegenPostNotify?.Invoke(); }
    }
}
