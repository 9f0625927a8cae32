' Holds an object's uid and its field baskets, and gives named access to fields spread across
' those baskets. Every property accessor goes through GetField, which creates a missing field, so
' reading a property can add an empty field to the object. Flatten merges all baskets into one for
' sending.
Imports System.Runtime.Serialization

<DataContract>
Public Class SoveliaObjectBase

   <DataMember(Name:="uid")>
   Property Uid As String

   <DataMember(Name:="baskets")>
   Property Baskets As SoveliaFieldBasket()

   ''' <summary>
   ''' Searches every basket in order and returns the first field with a matching name. When nothing
   ''' matches, it appends a new field with no Value to the first basket, so the result is never
   ''' Nothing. If Baskets is Nothing, one empty basket is created first. An empty Baskets array
   ''' makes First throw.
   ''' </summary>
   Public Function GetField(name As String) As SoveliaObjectField
      If (Baskets Is Nothing) Then
         Dim basket = New SoveliaFieldBasket()
         basket.Fields = {}
         Baskets = {basket}
      Else
         For Each basket In Baskets
            For Each field In basket.Fields
               If (field.Name = name) Then
                  Return field
               End If
            Next
         Next
      End If
      Dim b = Baskets.First()
      Dim newField = New SoveliaObjectField() With {.Name = name}
      ' Arrays have a fixed size, so the field list is rebuilt with Concat and the new array is
      ' stored back in the basket.
      b.Fields = b.Fields.Concat({newField}).ToArray()
      Return newField
   End Function

   ''' <summary>
   ''' Puts the fields of all baskets, in basket order, into one basket on a new SoveliaObject. The
   ''' field instances are shared rather than copied, Uid is not set on the result, and duplicate
   ''' names across baskets are all kept.
   ''' </summary>
   Friend Overridable Function Flatten() As SoveliaObject
      Dim basket = New SoveliaFieldBasket() With {
         .Fields = Baskets.SelectMany(Function(b) b.Fields).ToArray()
      }
      Return New SoveliaObject() With {.Baskets = {basket}}
   End Function

   ''' <summary>
   ''' Returns the first DocID value, or Nothing when there are no values: a Value of {"A","B"}
   ''' yields "A". The setter replaces every value with a one-element array. The Nothing checks on
   ''' field always pass, because GetField never returns Nothing.
   ''' </summary>
   Property DocId As String
      Get
         Dim field = GetField("DocID")
         If (field Is Nothing) Then
            Return Nothing
         End If
         If (field.Value Is Nothing OrElse field.Value.Count = 0) Then
            Return Nothing
         End If
         Return field.Value(0)
      End Get
      Set(value As String)
         Dim field = GetField("DocID")
         If (field IsNot Nothing) Then
            field.Value = {value}
         End If
      End Set
   End Property

   Property DocKey As String
      Get
         Dim field = GetField("DocKey")
         If (field Is Nothing) Then
            Return Nothing
         End If
         If (field.Value Is Nothing OrElse field.Value.Count = 0) Then
            Return Nothing
         End If
         Return field.Value(0)
      End Get
      Set(value As String)
         Dim field = GetField("DocKey")
         If (field IsNot Nothing) Then
            field.Value = {value}
         End If
      End Set
   End Property

   ''' <summary>
   ''' TypeName and ClassName repeat the DocId pattern over the Typetree and ClassName fields.
   ''' </summary>
   Public Property TypeName As String
      Get
         Dim field = GetField("Typetree")
         If (field Is Nothing) Then
            Return Nothing
         End If
         If (field.Value Is Nothing OrElse field.Value.Count = 0) Then
            Return Nothing
         End If
         Return field.Value(0)
      End Get
      Set(value As String)
         Dim field = GetField("Typetree")
         If (field IsNot Nothing) Then
            field.Value = {value}
         End If
      End Set
   End Property

   Public Property ClassName As String
      Get
         Dim field = GetField("ClassName")
         If (field Is Nothing) Then
            Return Nothing
         End If
         If (field.Value Is Nothing OrElse field.Value.Count = 0) Then
            Return Nothing
         End If
         Return field.Value(0)
      End Get
      Set(value As String)
         Dim field = GetField("ClassName")
         If (field IsNot Nothing) Then
            field.Value = {value}
         End If
      End Set
   End Property
End Class
