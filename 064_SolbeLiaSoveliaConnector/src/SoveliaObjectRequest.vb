' Builds the request body, an objects array, either to prepare a new item of a schema type or to
' send a prepared object back as one merged basket.
Imports System.Runtime.Serialization

<DataContract()>
Public Class SoveliaObjectRequest

   <DataMember(Name:="objects")>
   Property Objects As SoveliaObject()

   Public Shared Function CreatePrepareRequest(itemType As SoveliaTypeSchema) As SoveliaObjectRequest
      ' Returns Nothing for a missing type or one whose CanBeCreated is false.
      If (itemType Is Nothing OrElse Not itemType.CanBeCreated) Then
         Return Nothing
      End If
      Dim request As New SoveliaObjectRequest()
      Dim item As New SoveliaObject()
      Dim basket = New SoveliaFieldBasket()
      Dim fields As New List(Of SoveliaObjectField)
      fields.Add(New SoveliaObjectField() With {.Name = "TypeTree", .Value = {itemType.Name}})
      ' Only dependency values with exactly one allowed value are preset. Zero or several choices
      ' are left for the server or the user to fill.
      For Each depValue In itemType.DependancyValues.Where(Function(dv) dv.Values IsNot Nothing AndAlso dv.Values.Count = 1)
         fields.Add(New SoveliaObjectField() With {.Name = depValue.FieldName, .Value = {depValue.Values(0)}})
      Next
      basket.Fields = fields.ToArray()
      item.Baskets = {basket}
      request.Objects = {item}
      Return request
   End Function

   Public Shared Function Create(preparedObject As SoveliaObject) As SoveliaObjectRequest
      Dim request As New SoveliaObjectRequest()
      ' Flattening merges all baskets into one. A Nothing preparedObject throws
      ' NullReferenceException.
      request.Objects = {preparedObject.Flatten()}
      Return request
   End Function

End Class
