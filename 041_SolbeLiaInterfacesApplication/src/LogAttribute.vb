Namespace Global.SolbeLia.Library

    ''' <summary>
    ''' Marks a property whose value is written to the log. Has no members, so only its presence carries meaning.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class LogAttribute
        Inherits Attribute
    End Class

End Namespace
