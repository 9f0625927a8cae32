Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ActivityEditor))>
Partial Public Class ActivityEditorView
    Implements IView
End Class
