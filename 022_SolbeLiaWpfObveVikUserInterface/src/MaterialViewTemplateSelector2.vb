''' <summary>
''' Declares no members, so it selects templates exactly as its base does.
''' </summary>
Public Class MaterialViewTemplateSelector2
    Inherits System.Windows.Controls.DataTemplateSelector


End Class
