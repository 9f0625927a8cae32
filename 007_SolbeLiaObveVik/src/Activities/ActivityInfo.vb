Namespace SolbeLia.ObveVik.Activities

    ''' <summary>
    ''' An activity of the profile as the workflows see it: its id and name, and where it stands in a
    ''' tree of child activities (its parent, its level and the depth of the whole tree).
    ''' </summary>
    Public Class ActivityInfo
        Implements Api.IActivity

        Public Property Id As String Implements Api.IActivity.Id
        Public Property Name As String Implements Api.IActivity.Name
        Public Property ParentId As String
        Public Property Level As Integer
        Public Property TotalLevels As Integer

    End Class

End Namespace

Namespace SolbeLia.ObveVik.Activities

    ''' <summary>
    ''' The property-grid categories of activity arguments.
    ''' </summary>
    Friend Module ArgumentCategories
        Public Const Input As String = "Input"
    End Module

End Namespace
