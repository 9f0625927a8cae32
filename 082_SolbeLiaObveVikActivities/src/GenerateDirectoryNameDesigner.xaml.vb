Imports System.Activities.Presentation
Partial Public Class GenerateDirectoryNameDesigner
    Inherits ActivityDesigner
End Class
