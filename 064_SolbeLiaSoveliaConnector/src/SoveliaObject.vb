' Maps a Sovelia object, its field baskets, files and link categories onto JSON-style member names
' for data-contract serialization, and adds operations that use a schema or a services wrapper.
' CreateLinkTo asks the schema for the relation class and link type, then appends a new child link
' category to this object. Flatten merges all basket fields into one basket. FetchFromServer and
' Lock build requests, call the wrapper and judge success by HTTP 200.
Imports System.Runtime.Serialization
Imports System.Net

<DataContract()>
Public Class SoveliaObject
	Inherits SoveliaObjectBase

	<DataMember(Name:="files")>
	Public Property Files As SoveliaFile()

	<DataMember(Name:="linkCategories")>
	Public Property LinkCategories As LinkCategory()

	Public Function CreateLinkTo(other As SoveliaObject, schema As SoveliaSchema) As SoveliaObjectBase
		If other Is Nothing Then
			Throw New ArgumentNullException(NameOf(other))
		End If

		Dim relationClass = schema.GetRelationClass(Me.ClassName, other.ClassName)

		If relationClass Is Nothing Then
			Throw New InvalidOperationException($"No relation class for {Me.ClassName}->{other.ClassName}")
		End If

		Dim linkType = schema.GetTypeByRelationClassName(relationClass.Name)

		If linkType Is Nothing Then
			Throw New InvalidOperationException($"Link type for class {relationClass.Name} not found.")
		End If

		' The link carries the target's Uid but the relation class and link type names, so it
		' describes the relation rather than a copy of the target.
		Dim linker = New SoveliaObjectBase() With
		{
			.Uid = other.Uid,
			.ClassName = relationClass.Name,
			.TypeName = linkType.Name
		}

		' Keys follow category count: none gives DocKey:1, two existing categories give DocKey:3.
		Dim docKey = 1
		If Me.LinkCategories IsNot Nothing Then
			docKey = Me.LinkCategories.Length + 1
		End If

		Dim lc = New LinkCategory() With
		{
			.Criteria = $"DocKey:{docKey}",
			.Mode = "DELTA",
			.Direction = "child",
			.Links = {linker}
		}

		If Me.LinkCategories Is Nothing Then
			Me.LinkCategories = {lc}
		Else
			Me.LinkCategories = Me.LinkCategories.Concat({lc}).ToArray()
		End If

		Return linker
	End Function

	''' <summary>
	''' Fields keep basket order, so baskets of 2 and 3 fields yield one basket of 5; only Baskets
	''' and Files are set on the result.
	''' </summary>
	Friend Overrides Function Flatten() As SoveliaObject
		Dim fields = Me.Baskets.SelectMany(Function(b) b.Fields).ToArray()
		Dim basket = New SoveliaFieldBasket() With
		{
			.Fields = fields
		}

		Return New SoveliaObject() With
		{
			.Baskets = {basket},
			.Files = Me.Files
		}
	End Function

	Public Shared Function FetchFromServer(data As IDictionary(Of String, String), services As SoveliaServicesWrapper) As SoveliaObject
		Dim so = data.ToSoveliaObject()
		Dim request = so.ToRequest()
		Dim rsp = services.GetObject(request)

		If rsp.HttpCode = CInt(HttpStatusCode.OK) Then
			' Gives Nothing also when a 200 response holds no objects.
			Return rsp.Result.Result.Objects.FirstOrDefault()
		Else
			Return Nothing
		End If
	End Function

	Public Function Lock(services As SoveliaServicesWrapper) As Boolean
		Dim request = SoveliaObjectRequest.Create(Me)
		Dim rsp = services.CheckOutObject(request)

		Return rsp.HttpCode = CInt(HttpStatusCode.OK)
	End Function
End Class

<DataContract()>
Public Class SoveliaFieldBasket
	<DataMember(Name:="fields")>
	Public Property Fields As SoveliaObjectField()
End Class

<DataContract()>
Public Class SoveliaObjectField
	<DataMember(Name:="name")>
	Public Property Name As String

	<DataMember(Name:="value")>
	Public Property Value As String()

	Public Overrides Function ToString() As String
		If Me.Value Is Nothing Then
			Return $"Name: {Me.Name}, Value: Nothing"
		Else
			Return $"Name: {Me.Name}, Value: {String.Join(", ", Me.Value)}"
		End If
	End Function
End Class
