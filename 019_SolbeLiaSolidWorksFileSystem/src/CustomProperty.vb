Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.swdocumentmgr

''' <summary>
''' A custom property read and written through the Document Manager: of the document, of a
''' configuration, or of a cut-list item when the CustomProperties feature sits under one.
''' </summary>
Public Class CustomProperty
    Inherits SolbeLia.Cad.Parameter

    Friend Sub New(info As IParameterInfo, configuration As IConfiguration)
        MyBase.New(info, configuration)
    End Sub

    Private ReadOnly Property CutListItem As CutListItem
        Get
            Return TryCast(Info.Feature.ParentFeature, CutListItem)
        End Get
    End Property

    Private ReadOnly Property NativeConfiguration As ISwDMConfiguration
        Get
            If Me.Configuration Is Nothing OrElse String.IsNullOrEmpty(Me.Configuration.Name) Then Return Nothing
            Return CType(Info.Feature.Document, Document).NativeDocument.ConfigurationManager.GetConfigurationByName(Me.Configuration.Name)
        End Get
    End Property

    ''' <summary>
    ''' Expression is the link text where the property is linked, else its value. A property
    ''' that does not exist reads as an empty expression and no value.
    ''' </summary>
    Protected Overrides Function ReadValue() As ParameterValue
        Dim result As ParameterValue = ParameterValue.Empty
        Dim fieldType As SwDmCustomInfoType
        Dim linkedTo As String = String.Empty
        Dim value As String
        If CutListItem IsNot Nothing Then
            value = CutListItem.Item.GetCustomPropertyValue2(Info.Name, fieldType, linkedTo)
        ElseIf NativeConfiguration IsNot Nothing Then
            value = NativeConfiguration.GetCustomPropertyValues(Info.Name, fieldType, linkedTo)
        Else
            value = CType(Info.Feature.Document, Document).NativeDocument.GetCustomPropertyValues(Info.Name, fieldType, linkedTo)
        End If
        result.EvaluatedValue = value
        If Not String.IsNullOrEmpty(linkedTo) Then
            result.Expression = linkedTo
        ElseIf value IsNot Nothing Then
            result.Expression = value
        End If
        Return result
    End Function

    ''' <summary>
    ''' An empty expression deletes the property; a new name is added as text.
    ''' </summary>
    Protected Overrides Sub WriteValue(value As ParameterValue)
        Dim name As String = Info.Name
        Dim exists As Boolean
        Dim fieldType As SwDmCustomInfoType
        Dim linkedTo As String = String.Empty
        Dim item As ISwDMCutListItem4 = Nothing
        If CutListItem IsNot Nothing Then item = CutListItem.Item
        Dim configuration = NativeConfiguration
        Dim document = CType(Info.Feature.Document, Document).NativeDocument
        If item IsNot Nothing Then
            exists = item.GetCustomPropertyValue2(name, fieldType, linkedTo) IsNot Nothing
        ElseIf configuration IsNot Nothing Then
            exists = configuration.GetCustomPropertyValues(name, fieldType, linkedTo) IsNot Nothing
        Else
            exists = document.GetCustomPropertyValues(name, fieldType, linkedTo) IsNot Nothing
        End If

        If String.IsNullOrEmpty(value.Expression) Then
            If Not exists Then Return
            If item IsNot Nothing Then
                item.DeleteCustomProperty(name)
            ElseIf configuration IsNot Nothing Then
                configuration.DeleteCustomProperty(name)
            Else
                document.DeleteCustomProperty(name)
            End If
        ElseIf exists Then
            If item IsNot Nothing Then
                item.SetCustomProperty(name, value.Expression)
            ElseIf configuration IsNot Nothing Then
                configuration.SetCustomProperty(name, value.Expression)
            Else
                document.SetCustomProperty(name, value.Expression)
            End If
        Else
            If item IsNot Nothing Then
                item.AddCustomProperty(name, SwDmCustomInfoType.swDmCustomInfoText, value.Expression)
            ElseIf configuration IsNot Nothing Then
                configuration.AddCustomProperty(name, SwDmCustomInfoType.swDmCustomInfoText, value.Expression)
            Else
                document.AddCustomProperty(name, SwDmCustomInfoType.swDmCustomInfoText, value.Expression)
            End If
        End If
    End Sub

End Class
