''' <summary>
''' Specifies the kind of user interface to create.
''' </summary>
Public Enum UserInterfaceType
    ''' <summary>
    ''' Values are explicit so each kind keeps a fixed number. New kinds go at the end.
    ''' </summary>
    Window = 0
    RibbonWindow = 1
    Dialog = 2
    UserControl = 3
    TaskPaneView = 4
    PropertyManagerView = 5
    ModelView = 6
    UiElement = 7
    TaskPane = 8
    Modeless = 9
    FixedSize = 10
End Enum
