''' <summary>
''' Wraps one VariableSection and builds its display Name as group/name from the variable's parent
''' group. When the parent is the root's default group, "Uncategorized" takes the group's place, so
''' a variable named Total in that group shows as Uncategorized/Total. Otherwise it shows the
''' group's DisplayName, a slash, and the name.
''' </summary>
Public Class VariablePresenter
    Friend Sub New(section As VariableSection)
        _variableSection = section
    End Sub
    Public ReadOnly Property Id As String
        Get
            Return _variableSection.Id
        End Get
    End Property
    Public ReadOnly Property Name As String
        Get
            Dim group As VariableGroupSection
            group = _variableSection.Parent
            If group Is _variableSection.RootSection.Variables.DefaultGroup Then Return String.Format("Uncategorized/{0}", _variableSection.Name)
            Return String.Format("{0}/{1}", group.DisplayName, _variableSection.Name)
        End Get
    End Property
    Public ReadOnly Property VariableSection As VariableSection
        Get
            Return _variableSection
        End Get
    End Property
    Private _variableSection As VariableSection
End Class
