Imports SolbeLia.SoveliaConnector

''' <summary>
''' One basket of an item: a field presenter for each of its fields that the schema knows, chosen by
''' the field's type.
''' </summary>
Public Class SoveliaBasketPresenter
    Inherits UserInterfaceElementPresenter

    Private ReadOnly _basket As SoveliaFieldBasket

    Public Sub New(editor As ItemEditorPresenterBase, basket As SoveliaFieldBasket)
        MyBase.New(editor)
        _basket = basket
        Dim schema = editor.Mode.Connector.CachedSchema
        For Each objectField In basket.Fields
            Dim field As SoveliaField = Nothing
            If schema.FieldSchema.TryGetValue(objectField.Name, field) Then
                AddChild(CreateFieldPresenter(field, objectField.Value, schema))
            End If
        Next
    End Sub

    Public ReadOnly Property Basket As SoveliaFieldBasket
        Get
            Return _basket
        End Get
    End Property

    Private Function CreateFieldPresenter(field As SoveliaField, value As String(), schema As SoveliaSchema) As SoveliaFieldPresenter
        Select Case If(field.Type, String.Empty).ToLowerInvariant()
            Case "textarea"
                Return New SoveliaTextAreaFieldPresenter(Me, field, field.Label, value)
            Case "longtextarea"
                Return New SoveliaLongTextAreaFieldPresenter(Me, field, field.Label, value)
            Case "list"
                Return New SoveliaListFieldPresenter(Me, field, field.Label, field.Values?.List, value)
            Case "querylist"
                Return New SoveliaQueryListFieldPresenter(Me, field, field.Label, value)
            Case "date"
                Return New SoveliaDateFieldPresenter(Me, field, field.Label, value)
            Case "boolean"
                Return New SoveliaBooleanFieldPresenter(Me, field, field.Label, value)
            Case "integer"
                Return New SoveliaIntegerFieldPresenter(Me, field, field.Label, value)
            Case "decimal"
                Return New SoveliaDecimalFieldPresenter(Me, field, field.Label, value)
            Case "user"
                Return New SoveliaUserFieldPresenter(Me, field, field.Label, schema.UserSchema, value)
            Case "tree"
                Return New SoveliaTreeFieldPresenter(Me, field, field.Label, value)
            Case "binary"
                Return New SoveliaBinaryFieldPresenter(Me, field, field.Label, value)
            Case Else
                Return New SoveliaStringFieldPresenter(Me, field, field.Label, value)
        End Select
    End Function

End Class
