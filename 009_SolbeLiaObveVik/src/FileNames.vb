' Defines a file name as a name, a character-replacement table and an ordered list of child
' element sections. Legacy XML children become typed child sections, chosen by their element name.
' ToString shows the pattern read straight from those XML children. ReplaceCharactersIn builds a
' replace function from the table on its first call and reuses it after that.
Imports SolbeLia.ObveVik.Id
Imports System.Runtime.CompilerServices

Namespace SolbeLia.ObveVik
	Public MustInherit Class FileNameDefinitionSectionBase
		Inherits UserDefinedProfileSection

		Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Protected Sub New(e As XElement)
			MyBase.New(e)
		End Sub

		Protected Sub New()
		End Sub

		Public Overrides ReadOnly Property DisplayName As String
			Get
				Return Name
			End Get
		End Property

		<IsEditableProperty>
		<PropertyCategory("GeneralProperties")>
		Public Property Name As String
			Get
				Return [Property]("Name").Value
			End Get
			Set(value As String)
				[Property]("Name").Value = value
			End Set
		End Property

		<IsEditableProperty(IsMultiline:=True)>
		<PropertyCategory("Behavior")>
		Public Property ReplaceCharacters As String
			Get
				Return [Property]("ReplaceCharacters").Value
			End Get
			Set(value As String)
				[Property]("ReplaceCharacters").Value = value
			End Set
		End Property

		Public ReadOnly Property Elements As IEnumerable(Of FilenameDefinitionElementSection)
			Get
				Return FindChildren(Of FilenameDefinitionElementSection)(Nothing)
			End Get
		End Property

		Protected Overrides Sub ParseLegacyData()
			MyBase.ParseLegacyData()
			' Each legacy child gets a GUID Id if it has none and is then mapped by local name to
			' a section type. Unknown names give Nothing.
			ParseLegacyData(Of FilenameDefinitionElementSection)(Element.Elements.Select(Function(e) e),
																 $"{Name} definitions",
																 Function(e)
																	 If String.IsNullOrEmpty(e.@Id) Then e.@Id = Guid.NewGuid.ToString
																	 Select Case e.Name.LocalName
																		 Case "ParentValue"
																			 Return New ParentValueSection(e)
																		 Case "OriginalValue"
																			 Return New OriginalValueSection(e)
																		 Case "Parameter"
																			 Return New VariableValueSection(e)
																		 Case "VaultRoot"
																			 Return New VaultRootSection(e)
																		 Case "String"
																			 Return New StringLiteralSection(e)
																		 Case "Separator"
																			 Return New SeparatorSection(e)
																		 Case "DirectorySeparator"
																			 Return New DirectorySeparatorSection(e)
																		 Case Else
																			 Return Nothing
																	 End Select
																 End Function)

		End Sub

		Private _replaceFunc As Func(Of String, String)

		''' <summary>
		''' The replace function is built once and kept, so it follows the ReplaceCharacters text as
		''' it stood at the first call. Empty text gives a function that returns its input.
		''' </summary>
		Public Function ReplaceCharactersIn(input As String) As String
			If _replaceFunc Is Nothing Then
				If String.IsNullOrEmpty(ReplaceCharacters) Then
					_replaceFunc = Function(s) s
				Else
					Using sr = New IO.StringReader(ReplaceCharacters)
						Dim replacementList As New List(Of (String, String))
						While True
							Dim line As String = sr.ReadLine()

							If line Is Nothing Then
								Exit While
							End If

							' Lines without a space are ignored. The text before the first space
							' is what to find, and the trimmed rest is its replacement. "/ -"
							' gives ("/", "-"), and "# " gives ("#", ""), which deletes "#".
							If line.Contains(" ") Then
								Dim finds = line.Split(" "c).First()
								Dim rep = String.Empty
								If Len(line) > finds.Length Then rep = line.Substring(finds.Length).Trim()
								replacementList.Add((finds, rep))

							End If
						End While
						' Pairs are applied in line order, each on the result of the one before.
						' The lines "a b" then "b c" turn "a" into "c".
						_replaceFunc = Function(s) replacementList.Aggregate(s, Function(current, tuple) current.Replace(tuple.Item1, tuple.Item2))
					End Using
				End If
			End If
			Return _replaceFunc.Invoke(input)
		End Function

		Public Overrides Function ToString() As String
			Dim result As New System.Text.StringBuilder
			' Each known child element adds its placeholder or literal text in document order, and
			' unknown elements add nothing.
			For Each e In Element.Elements
				Select Case e.Name.LocalName
					Case "VaultRoot"
						result.Append("{Vault Root}")
					Case "ParentValue"
						result.Append("{Parent}")
					Case "OriginalValue"
						result.Append("{Original}")
					Case "Parameter"
						Dim pref As String = e.@ParameterRef
						Dim p As Xml.Linq.XElement = Nothing
						If p Is Nothing Then
							result.Append("{?}")
						Else
							result.Append($"{{{p.@Name}}}")
						End If
					Case "String"
						result.Append(e.@Value)
					Case "Separator"
						result.Append(e.@Value)
					Case "DirectorySeparator"
						result.Append("\")
				End Select
			Next
			Return result.ToString()
		End Function

		Public Overrides Function GetReferences() As List(Of ProfileSectionReference)
			Dim result = MyBase.GetReferences()
			' A reference is added for each element section under this definition.
			For Each e In Me.Elements
				result.AddRange(ProfileSectionReference.Create(Me, e))
			Next

			Return result
		End Function

	End Class

	Public MustInherit Class FilenameDefinitionElementSection
		Inherits UserDefinedProfileSection
		Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub
		Protected Sub New(e As XElement)
			MyBase.New(e)
		End Sub
		Protected Sub New()
		End Sub
	End Class

End Namespace
