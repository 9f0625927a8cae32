' Template selector that overrides nothing, so base DataTemplateSelector behaviour applies.
Imports System.Windows.Controls

Public Class MaterialViewTemplateSelector
    Inherits DataTemplateSelector

End Class
