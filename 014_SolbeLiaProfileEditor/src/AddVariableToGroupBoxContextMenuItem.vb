''' <summary>
''' Context menu item to add a variable to a group box.
''' </summary>
Public Class AddVariableToGroupBoxContextMenuItem
    Inherits AddVariableToContextMenuItem(Of SolbeLia.ObveVik.VariableInputSection)
End Class
