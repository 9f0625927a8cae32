' Stands in for the drag-and-drop enums of WPF's PresentationCore (System.Windows.DragDropEffects and
' DragDropKeyStates) where the runtime has no WPF (Mono), so that presenters that take part in drag and drop load.
Namespace System.Windows

    <Flags>
    Public Enum DragDropEffects
        None = 0
        Copy = 1
        Move = 2
        Link = 4
        Scroll = &H80000000
        All = Copy Or Move Or Scroll
    End Enum

    <Flags>
    Public Enum DragDropKeyStates
        None = 0
        LeftMouseButton = 1
        RightMouseButton = 2
        ShiftKey = 4
        ControlKey = 8
        MiddleMouseButton = 16
        AltKey = 32
    End Enum

End Namespace
