' Converts between flat string dictionaries and SoveliaObject, wraps objects into requests, and
' turns a ParsedSoveliaSchema into lookup dictionaries keyed by login or name. ToSoveliaObject
' followed by ToDict returns the original pairs.
Option Strict On

Public Module SoveliaObjectExtensions
   <Runtime.CompilerServices.Extension()>
   Public Function ToSoveliaObject(dict As IDictionary(Of String, String)) As SoveliaObject
      If (dict Is Nothing) Then
         Throw New InvalidOperationException("Failed to create sovelia objet: dictionary is null.")
      End If
      ' Each key becomes one field holding a single-element value array, and all fields go into
      ' one basket, in the dictionary's enumeration order.
      Dim obj As New SoveliaObject
      Dim basket As New SoveliaFieldBasket()
      basket.Fields = (From kv In dict
                       Select New SoveliaObjectField() With {.Name = kv.Key, .Value = {kv.Value}}).ToArray()
      obj.Baskets = {basket}
      Return obj
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function IsValidSoveliaObject(dict As IDictionary(Of String, String)) As Boolean
      If (dict Is Nothing) Then
         Return False
      End If
      Dim docId As String = Nothing
      ' A dictionary is valid only when it has a DocID key with a non-empty value. Nothing and ""
      ' both fail.
      Return dict.TryGetValue("DocID", docId) AndAlso Not String.IsNullOrEmpty(docId)
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function ToDict(so As SoveliaObject) As IDictionary(Of String, String)
      ' Flattening first lets fields from every basket land in one dictionary.
      Dim basket = so.Flatten().Baskets.FirstOrDefault()
      If (basket Is Nothing) Then
         Return New Dictionary(Of String, String)
      End If
      ' Each name maps to its first value, or to Nothing when Value is Nothing or empty. A name
      ' that appears in two baskets makes ToDictionary throw ArgumentException.
      Return basket.Fields.ToDictionary(Function(f) f.Name, Function(f) f.Value?.FirstOrDefault())
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function ToRequest(so As SoveliaObject) As SoveliaObjectRequest
      Dim req As New SoveliaObjectRequest()
      ' Wraps the object as it is, without flattening, unlike SoveliaObjectRequest.Create.
      req.Objects = {so}
      Return req
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function ToUserDict(schema As ParsedSoveliaSchema) As IDictionary(Of String, SoveliaUser)
      If (schema Is Nothing) Then
         Throw New InvalidOperationException("Failed to create field dictionary: schema is null.")
      End If
      ' Duplicate logins throw ArgumentException and a Nothing login throws ArgumentNullException,
      ' and the same holds for the name-keyed dictionaries below.
      Return schema.Users.ToDictionary(Function(u) u.Login, Function(u) u)
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function ToFieldDict(schema As ParsedSoveliaSchema) As IDictionary(Of String, SoveliaField)
      If (schema Is Nothing) Then
         Throw New InvalidOperationException("Failed to create field dictionary: schema is null.")
      End If
      Return schema.Fields.ToDictionary(Function(f) f.Name, Function(f) f)
   End Function

   <Runtime.CompilerServices.Extension>
   Public Function ToClassDict(schema As ParsedSoveliaSchema) As IDictionary(Of String, SoveliaClass)
      If (schema Is Nothing) Then
         Throw New InvalidOperationException("Failed to create class dictionary: schema is null.")
      End If
      Return schema.Classes.ToDictionary(Function(c) c.Name, Function(c) c)
   End Function

   <Runtime.CompilerServices.Extension>
   Public Function ToTypeDict(schema As ParsedSoveliaSchema) As IDictionary(Of String, SoveliaTypeSchema)
      If (schema Is Nothing) Then
         Throw New InvalidOperationException("Failed to create type dictionary: schema is null.")
      End If

      ' The lambda is declared before it is assigned so that it can call itself through
      ' flattenType.
      Dim flattenType As Func(Of SoveliaTypeSchema, IEnumerable(Of SoveliaTypeSchema))
      flattenType = Function(t) If(t.SubTypes Is Nothing,
                                   {t},
                                   {t}.Concat(t.SubTypes.SelectMany(flattenType)))
      ' The walk is depth-first with each parent before its subtypes, and the root is added last.
      ' For root R with subtypes A (child A1) and B, the order is A, A1, B, R. The root's own
      ' SubTypes must be non-Nothing here.
      Dim flatTypes = schema.TypeTreeSchema.RootType.SubTypes.SelectMany(flattenType).Concat({schema.TypeTreeSchema.RootType})
      ' A type with a Nothing name is keyed by String.Empty, because ToDictionary rejects Nothing
      ' keys.
      Return flatTypes.ToDictionary(Function(f) If(f.Name, String.Empty), Function(f) f)

   End Function

End Module
