' Reads and writes one summary field of the owning document, choosing the field by the parameter's
' name. Both ReadValue and WriteValue cast the feature's document to Document and then use the
' matching string property of its native document.
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Cad
Public Class SummaryInfoValue
    Inherits Parameter

    Friend Sub New(info As IParameterInfo, configuration As IConfiguration)
        MyBase.New(info, configuration)
    End Sub

    Protected Overrides Function ReadValue() As ParameterValue
        Dim value = ParameterValue.Empty
        Dim document = CType(Info.Feature.Document, Document)
        Dim nativeDoc = document.NativeDocument
        ' A name other than the five cases leaves Expression as ParameterValue.Empty set it.
        Select Case Info.Name
            Case "Title"
                value.Expression = nativeDoc.Title
            Case "Subject"
                value.Expression = nativeDoc.Subject
            Case "Author"
                value.Expression = nativeDoc.Author
            Case "Keywords"
                value.Expression = nativeDoc.Keywords
            Case "Comments"
                value.Expression = nativeDoc.Comments
        End Select
        ' Summary fields are plain text, so the evaluated value is the same string as the
        ' expression; for example, a title of "Bracket" gives "Bracket" for both.
        value.EvaluatedValue = value.Expression
        Return value
    End Function

    Protected Overrides Sub WriteValue(value As ParameterValue)
        Dim document = CType(Info.Feature.Document, Document)
        Dim nativeDoc = document.NativeDocument
        ' Only Expression is written back, and an unmatched name writes nothing.
        Select Case Info.Name
            Case "Title"
                nativeDoc.Title = value.Expression
                Exit Select
            Case "Subject"
                nativeDoc.Subject = value.Expression
                Exit Select
            Case "Author"
                nativeDoc.Author = value.Expression
                Exit Select
            Case "Keywords"
                nativeDoc.Keywords = value.Expression
                Exit Select
            Case "Comments"
                nativeDoc.Comments = value.Expression
                Exit Select
        End Select
    End Sub
End Class
