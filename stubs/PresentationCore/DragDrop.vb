' Stands in for System.Windows.DragDropEffects and DragDropKeyStates of WPF's PresentationCore where the runtime has no
' WPF (Mono): the enums that drag-and-drop handlers take and answer with, with the members the code names.
Namespace System.Windows

    <Flags>
    Public Enum DragDropEffects
        None = 0
        Copy = 1
        Move = 2
    End Enum

    <Flags>
    Public Enum DragDropKeyStates
        None = 0
        ControlKey = 8
    End Enum

End Namespace
