Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ActivityEditor))>
Partial Public Class ActivityEditorView : Inherits UserControl
    Implements IView
End Class
