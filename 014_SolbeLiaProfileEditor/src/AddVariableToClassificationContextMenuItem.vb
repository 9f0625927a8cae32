''' <summary>
''' Context menu item to add a variable to a classification.
''' </summary>
Public Class AddVariableToClassificationContextMenuItem
    Inherits AddVariableToContextMenuItem(Of SolbeLia.ObveVik.ClassificationVariableSection)
End Class
