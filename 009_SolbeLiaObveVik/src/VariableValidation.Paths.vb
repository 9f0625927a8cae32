Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The value must be a valid file name.
    ''' </summary>
    Public Class IsValidFileNameValidationType
        Inherits AllowEmptyVariableValidationType

        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Protected Overrides Function InternalIsValid(ByVal value As String) As Boolean
            Return Not String.IsNullOrEmpty(value) AndAlso value.IndexOfAny(IO.Path.GetInvalidFileNameChars()) < 0
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("IsValidFileName", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"))
        End Function
    End Class

    ''' <summary>
    ''' The value must be a valid path.
    ''' </summary>
    Public Class IsValidPathValidationType
        Inherits AllowEmptyVariableValidationType

        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Protected Overrides Function InternalIsValid(ByVal value As String) As Boolean
            Return Not String.IsNullOrEmpty(value) AndAlso value.IndexOfAny(IO.Path.GetInvalidPathChars()) < 0
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("IsValidPath", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"))
        End Function
    End Class

End Namespace
