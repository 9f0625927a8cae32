' Describes one selected CAD item and round-trips it through an int:Selection XML element. The
' item is given by selection type, document and component file names, parent feature, name, native
' identifier and referenced configuration. The constructor stores every null string as
' String.Empty, so the other members use the fields without null checks. Equals and GetHashCode
' rest on the same core fields, while Key groups selections by configuration and file instead.
Imports System.Text
Imports System.Xml.Linq
Imports <xmlns:int="http://www.solbelia.com/Schemas/Cad/Interfaces.1.1.0.xsd">

Public Class SelectionInfoBase
    Implements ISelectionInfo

#Region "Constructors"

    ''' <summary>
    ''' Every string argument may be Nothing; storing String.Empty instead means ToXml writes each
    ''' attribute and Equals can call methods on the fields.
    ''' </summary>
    Sub New(ByVal type As SelectionType, ByVal documentFileName As String, _
             ByVal componentFileName As String, _
             ByVal parentFeatureName As String, ByVal selectionName As String, _
             ByVal nativeIdentifier As String, ByVal referencedConfiguration As String)
        _type = type
        _documentFileName = documentFileName
        If _documentFileName Is Nothing Then _documentFileName = String.Empty
        _name = selectionName
        If _name Is Nothing Then _name = String.Empty
        _componentFileName = componentFileName
        If _componentFileName Is Nothing Then _componentFileName = String.Empty
        _parentFeatureName = parentFeatureName
        If _parentFeatureName Is Nothing Then _parentFeatureName = String.Empty
        _nativeIdentifier = nativeIdentifier
        If _nativeIdentifier Is Nothing Then _nativeIdentifier = String.Empty
        _referencedConfiguration = referencedConfiguration
        If _referencedConfiguration Is Nothing Then _referencedConfiguration = String.Empty
    End Sub

#End Region

#Region "Properties"

    Private _type As SelectionType = SelectionType.Unknown
    Public ReadOnly Property Type() As SelectionType Implements ISelectionInfo.Type
        Get
            Return _type
        End Get
    End Property

    Private _documentFileName As String = String.Empty
    Public ReadOnly Property DocumentFileName() As String Implements ISelectionInfo.DocumentFileName
        Get
            Return _documentFileName
        End Get
    End Property

    Private _name As String = String.Empty
    Public ReadOnly Property Name() As String Implements ISelectionInfo.Name
        Get
            Return _name
        End Get
    End Property

    Private _nativeIdentifier As String
    Public ReadOnly Property NativeIdentifier() As String Implements ISelectionInfo.NativeIdentifier
        Get
            Return _nativeIdentifier
        End Get
    End Property

    Private _componentFileName As String
    Public ReadOnly Property ComponentFileName() As String Implements ISelectionInfo.ComponentFileName
        Get
            Return _componentFileName
        End Get
    End Property

    Private _parentFeatureName As String = String.Empty
    Public ReadOnly Property ParentFeatureName() As String Implements ISelectionInfo.ParentFeatureName
        Get
            Return _parentFeatureName
        End Get
    End Property

    Private _referencedConfiguration As String
    Public ReadOnly Property ReferencedConfiguration() As String Implements ISelectionInfo.ReferencedConfiguration
        Get
            Return _referencedConfiguration
        End Get
    End Property

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Ors the hashes of type, document file name and name, all of which Equals also compares, so
    ''' equal instances give equal codes.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim result As Integer = _type.GetHashCode()
        If _documentFileName IsNot Nothing Then result = result Or _documentFileName.GetHashCode()
        If _name IsNot Nothing Then result = result Or _name.GetHashCode()
        Return result
    End Function

    ''' <summary>
    ''' Accepts any ISelectionInfo, not just this class, and compares type, document file name, name
    ''' and native identifier with ordinal, case-sensitive equality. Component, parent feature and
    ''' referenced configuration are ignored, so one item seen in two configurations counts as
    ''' equal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim result As Boolean = False
        If obj IsNot Nothing AndAlso GetType(ISelectionInfo).IsAssignableFrom(obj.GetType()) Then
            Dim other As ISelectionInfo = CType(obj, ISelectionInfo)
            If _type.Equals(other.Type) Then
                If _documentFileName.Equals(other.DocumentFileName) Then
                    If _name.Equals(other.Name) Then
                        If _nativeIdentifier Is Nothing Then
                            If other.NativeIdentifier Is Nothing Then result = True
                        Else
                            ' If the other implementation returns Nothing, String.Equals gives
                            ' False, so an empty identifier never matches a null one.
                            If _nativeIdentifier.Equals(other.NativeIdentifier) Then result = True
                        End If
                    End If
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Name "Boss1" with configuration "Default" gives "Boss1 (Default)"; an empty configuration
    ''' leaves just the name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim result As New StringBuilder()
        result.Append(_name)
        If Not String.IsNullOrEmpty(_referencedConfiguration) Then
            result.Append(String.Format(" ({0})", _referencedConfiguration))
        End If
        Return result.ToString()
    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' A missing attribute reads as Nothing and becomes an empty string, but SelectionType must
    ''' hold an enum member name, as ToXml writes it, or Enum.Parse throws; the element's own name
    ''' is not checked.
    ''' </summary>
    Public Shared Function FromXml(ByVal source As XElement) As SelectionInfoBase

        Dim result As SelectionInfoBase = New SelectionInfoBase(CType([Enum].Parse(GetType(SelectionType), source.@SelectionType), SelectionType), _
                                                                source.@DocumentFileName, _
                                                                source.@ComponentFileName, source.@ParentFeatureName, _
                                                                source.@Name, source.@NativeIdentifier, source.@ReferencedConfiguration)

        Return result


    End Function

    Public Function ToXml() As XElement Implements ISelectionInfo.ToXml

        ' The type is written by name so that FromXml can parse it back.
        Dim e As XElement = <int:Selection
                                SelectionType=<%= Type().ToString() %>
                                Name=<%= Name %>
                                DocumentFileName=<%= DocumentFileName %>
                                ComponentFileName=<%= ComponentFileName %>
                                ParentFeatureName=<%= ParentFeatureName %>
                                ReferencedConfiguration=<%= ReferencedConfiguration %>
                                NativeIdentifier=<%= NativeIdentifier %>/>

        Return e


    End Function
#End Region

    ''' <summary>
    ''' Unlike Equals, the key leaves out the selection name except for cut-list items.
    ''' </summary>
    Public ReadOnly Property Key(Optional ByVal withConfigurationName As Boolean = True) As String
        Get
            Dim result As StringBuilder = New StringBuilder()

            Select Case _type

                Case SelectionType.CutListItem
                    result.Append(_name)
                    result.Append("@")
                    result.Append(_documentFileName)

                Case Else
                    If withConfigurationName Then
                        If Not String.IsNullOrEmpty(_referencedConfiguration) Then
                            result.Append(_referencedConfiguration)
                            result.Append("@")
                        End If
                    End If

                    If (String.IsNullOrEmpty(_componentFileName)) Then
                        result.Append(_documentFileName)
                    Else
                        result.Append(_componentFileName)
                    End If

            End Select

            Return result.ToString()
        End Get
    End Property

End Class
