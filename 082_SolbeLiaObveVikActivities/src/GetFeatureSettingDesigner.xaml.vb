Imports System.Activities.Presentation

Partial Public Class GetFeatureSettingDesigner
    Inherits ActivityDesigner
End Class
