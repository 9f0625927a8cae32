
Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Base of ActivityValidation, ExactString, IsInteger, IsNotEmpty, IsNumeric, MaxInteger....
    ''' </summary>
    Public MustInherit Class VariableValidationType

        Public Overridable Function IsValid(value As String) As Boolean
            Return Nothing
        End Function
        Public Overridable Function ToXml() As XElement
            Return Nothing
        End Function
        Public Overridable ReadOnly Property InvalidMessage As String
            Get
                Return Nothing
            End Get
        End Property
        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Base of MinLengthValidationType, MaxLengthValidationType, ExactStringValidationType, IsMatchValidationType, StartsWithValidationType, EndsWithValidationType....
    ''' </summary>
    Public MustInherit Class AllowEmptyVariableValidationType
        Inherits VariableValidationType

        Protected Overridable Function InternalIsValid(ByVal value As String) As Boolean
            Return Nothing
        End Function
        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
        Public Overridable ReadOnly Property InvalidMessage As String
            Get
                Return Nothing
            End Get
        End Property
    End Class

End Namespace
