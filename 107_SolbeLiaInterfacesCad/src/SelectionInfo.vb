' Describes one selected CAD object as a read-only set of strings plus a SelectionType, and
' converts it to and from an XML Selection element in the namespace imported above. The
' constructor replaces every Nothing string except componentReference with String.Empty, which
' lets Equals, ToString and Key call string methods without null checks. Equality and the hash
' rest on type, document file name and name, and Equals also compares the native identifier, so
' the configuration, the component file and the value do not affect comparisons. Key builds a
' lookup string from configuration and file names instead.
Imports System.Xml.Linq
Imports System.Text
Imports <xmlns:int="http://www.solbelia.com/Schemas/Cad/Interfaces.1.1.0.xsd">
Public Class SelectionInfo : Implements ISelectionInfo

	Private ReadOnly _type As SelectionType = SelectionType.Unknown
	Private ReadOnly _documentFileName As String = String.Empty
	Private ReadOnly _name As String = String.Empty
	Private ReadOnly _nativeIdentifier As String
	Private ReadOnly _componentFileName As String
	Private ReadOnly _parentFeatureName As String = String.Empty
	Private ReadOnly _referencedConfiguration As String
	Private ReadOnly _value As String
	Private ReadOnly _componentReference As String
	''' <summary>
	''' This is the only field not declared ReadOnly, though nothing here writes it after the
	''' constructor.
	''' </summary>
	Private _documentReferencedConfiguration As String

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(ByVal type As SelectionType,
				   ByVal documentFileName As String,
				   ByVal componentFileName As String,
				   ByVal parentFeatureName As String,
				   ByVal selectionName As String,
				   ByVal nativeIdentifier As String,
				   ByVal referencedConfiguration As String,
				   ByVal value As String,
				   ByVal componentReference As String,
				   Optional ByVal documentReferencedConfiguration As String = Nothing)
		Me._type = type

		Me._documentFileName = documentFileName
		' Each Nothing becomes String.Empty; componentReference at the end is stored as given and
		' so may stay Nothing.
		If Me._documentFileName Is Nothing Then Me._documentFileName = String.Empty
		Me._name = selectionName
		If Me._name Is Nothing Then Me._name = String.Empty
		Me._componentFileName = componentFileName
		If Me._componentFileName Is Nothing Then Me._componentFileName = String.Empty
		Me._parentFeatureName = parentFeatureName
		If Me._parentFeatureName Is Nothing Then Me._parentFeatureName = String.Empty
		Me._nativeIdentifier = nativeIdentifier
		If Me._nativeIdentifier Is Nothing Then Me._nativeIdentifier = String.Empty
		Me._referencedConfiguration = referencedConfiguration
		If Me._referencedConfiguration Is Nothing Then Me._referencedConfiguration = String.Empty
		Me._documentReferencedConfiguration = documentReferencedConfiguration
		If Me._documentReferencedConfiguration Is Nothing Then Me._documentReferencedConfiguration = String.Empty
		Me._value = value
		If Me._value Is Nothing Then Me._value = String.Empty
		Me._componentReference = componentReference
	End Sub

	Public ReadOnly Property Type As SelectionType Implements ISelectionInfo.Type
		Get
			Return Me._type
		End Get
	End Property

	Public ReadOnly Property DocumentFileName As String Implements ISelectionInfo.DocumentFileName
		Get
			Return Me._documentFileName
		End Get
	End Property


	Public ReadOnly Property Name As String Implements ISelectionInfo.Name
		Get
			Return Me._name
		End Get
	End Property

	''' <summary>
	''' Gets the native identifier for the selected object.
	''' </summary>
	''' <remarks>
	''' Good choice to issue a command to re-select the feature to restore 
	''' selection information at a later point is the MarkNode() 
	''' (SelectMgr.MarkNode(), referring to SolidWorks).
	''' </remarks>
	Public ReadOnly Property NativeIdentifier As String Implements ISelectionInfo.NativeIdentifier
		Get
			Return Me._nativeIdentifier
		End Get
	End Property

	Public ReadOnly Property ComponentFileName As String Implements ISelectionInfo.ComponentFileName
		Get
			Return Me._componentFileName
		End Get
	End Property

	Public ReadOnly Property ParentFeatureName As String Implements ISelectionInfo.ParentFeatureName
		Get
			Return Me._parentFeatureName
		End Get
	End Property

	Public ReadOnly Property ReferencedConfiguration As String Implements ISelectionInfo.ReferencedConfiguration
		Get
			Return Me._referencedConfiguration
		End Get
	End Property

	Public ReadOnly Property Value As String Implements ISelectionInfo.Value
		Get
			Return Me._value
		End Get
	End Property

	Public ReadOnly Property ComponentReference As String Implements ISelectionInfo.ComponentReference
		Get
			Return Me._componentReference
		End Get
	End Property

	Public ReadOnly Property DocumentReferencedConfiguration As String Implements ISelectionInfo.DocumentReferencedConfiguration
		Get
			Return Me._documentReferencedConfiguration
		End Get
	End Property
#Region "Equality overrides"
	''' <summary>
	''' Combines only fields that Equals also compares, so equal instances get equal hashes.
	''' </summary>
	Public Overrides Function GetHashCode() As Integer
		Dim result As Integer = Me._type.GetHashCode()

		If (Not Me._documentFileName Is Nothing) Then
			result = result Or Me._documentFileName.GetHashCode()
		End If

		If (Not Me._name Is Nothing) Then
			result = result Or Me._name.GetHashCode()
		End If

		Return result
	End Function

	''' <summary>
	''' Accepts any ISelectionInfo implementation, not only this class, and compares type, document
	''' file name and name with case-sensitive ordinal equality; if the other object returns Nothing
	''' for one of these strings, the result is False.
	''' </summary>
	Public Overrides Function Equals(obj As Object) As Boolean
		Dim result As Boolean = False
		If (Not obj Is Nothing) Then

			If (GetType(ISelectionInfo).IsAssignableFrom(obj.GetType())) Then

				Dim info As ISelectionInfo = DirectCast(obj, ISelectionInfo)
				If (Me._type.Equals(info.Type) AndAlso
					Me._documentFileName.Equals(info.DocumentFileName) AndAlso
					Me._name.Equals(info.Name)) Then
					' The constructor never leaves _nativeIdentifier as Nothing, so the ElseIf
					' branch decides, and an other NativeIdentifier of Nothing makes the two
					' unequal.
					If (Me._nativeIdentifier Is Nothing) Then
						If (info.NativeIdentifier Is Nothing) Then result = True
					ElseIf (Me._nativeIdentifier.Equals(info.NativeIdentifier)) Then
						result = True
					End If
					' else the result is False
				End If
			End If
		End If

		Return result
	End Function

	''' <summary>
	''' Shows the name, then the configuration in parentheses when one is set, for example
	''' Boss-Extrude1 (Default).
	''' </summary>
	Public Overrides Function ToString() As String
		Dim result As New StringBuilder()

		result.Append(Me._name)

		If Not String.IsNullOrEmpty(Me._referencedConfiguration) Then
			result.Append(String.Format(" ({0})", Me._referencedConfiguration))
		End If

		Return result.ToString()
	End Function
#End Region

	Public Shared Function FromXml(ByVal source As XElement) As SelectionInfo
		' Enum.Parse throws when the SelectionType attribute is missing or names no SelectionType
		' member; other missing attributes read as Nothing and the constructor turns them into
		' String.Empty.
		Dim xType As SelectionType = CType([Enum].Parse(GetType(SelectionType),
							  source.@SelectionType),
							  SelectionType)

		' Value, ComponentReference and DocumentReferencedConfiguration are not in the XML, so
		' they come back empty. The fields Equals compares all go through ToXml and back, so a
		' restored instance equals its source.
		Return New SelectionInfo(xType,
								 source.@DocumentFileName,
								 source.@ComponentFileName,
								 source.@ParentFeatureName,
								 source.@Name,
								 source.@NativeIdentifier,
								 source.@ReferencedConfiguration,
								 String.Empty,
								 String.Empty)

	End Function

	Public Function ToXml() As XElement Implements ISelectionInfo.ToXml
		' Writes exactly the attributes FromXml reads; the element name is bound to the int
		' namespace imported at the top, and SelectionInfoCollection.FromXml looks for it under
		' that name.
		Dim result As XElement = <int:Selection
									 SelectionType=<%= Me.Type.ToString() %>
									 Name=<%= Me.Name %>
									 DocumentFileName=<%= Me.DocumentFileName %>
									 ComponentFileName=<%= Me.ComponentFileName %>
									 ParentFeatureName=<%= Me.ParentFeatureName %>
									 ReferencedConfiguration=<%= Me.ReferencedConfiguration %>
									 NativeIdentifier=<%= Me.NativeIdentifier %>/>

		Return result
	End Function

	''' <summary>
	''' Gets the unique key for the selected object: KEY = Configuration@FileName,
	''' or Name@DocumentFileName for cut list items.
	''' </summary>
	''' <param name="withConfigurationName">
	''' Whether the referenced configuration name is included in the key.
	''' </param>
	Public ReadOnly Property Key(Optional ByVal withConfigurationName As Boolean = True) As String
		Get
			Dim result As New StringBuilder

			' If selection type is a cut list item, define the KEY = Name@DocumentName
			Select Case _type
				' Cut list items ignore both withConfigurationName and the component file name.
				Case SelectionType.CutListItem
					result.Append(Me.Name)
					result.Append("@")
					result.Append(Me._documentFileName)
				Case Else

					If withConfigurationName AndAlso Not String.IsNullOrEmpty(Me._referencedConfiguration) Then
						result.Append(Me._referencedConfiguration)
						result.Append("@")
					End If
					If String.IsNullOrEmpty(Me._componentFileName) Then
						result.Append(Me._documentFileName)
					Else
						result.Append(Me._componentFileName)
					End If
			End Select
			Return result.ToString()
		End Get
	End Property

End Class
