Imports System.IO
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' A material database file (.sldmat): its classifications and their materials, read from the
''' file on first use.
''' </summary>
Public Class MaterialDataBase
    Implements IMaterialDatabase

    Private ReadOnly _filePath As String
    Private _classifications As IMaterialClassification()

    Public Sub New(ByVal path As String)
        _filePath = path
    End Sub

    Public ReadOnly Property Name As String Implements IMaterialDatabase.Name
        Get
            Return Path.GetFileNameWithoutExtension(_filePath)
        End Get
    End Property

    Public ReadOnly Property NameWithExtension As String Implements IMaterialDatabase.NameWithExtension
        Get
            Return Path.GetFileName(_filePath)
        End Get
    End Property

    Public ReadOnly Property FilePath As String Implements IMaterialDatabase.FilePath
        Get
            Return _filePath
        End Get
    End Property

    ''' <summary>
    ''' A material is contained when a classification of this file holds a material of that name.
    ''' </summary>
    Public Function Contains(ByVal material As IMaterialInfo) As Boolean Implements IMaterialDatabase.Contains
        If material Is Nothing Then Return False
        Return Classifications.Any(Function(c) c.Materials.Any(Function(m) String.Equals(m.Name, material.Name, StringComparison.OrdinalIgnoreCase)))
    End Function

    Public ReadOnly Property Classifications As IMaterialClassification() Implements IMaterialDatabase.Classifications
        Get
            If _classifications Is Nothing Then
                If File.Exists(_filePath) Then
                    Dim root = XDocument.Load(_filePath).Root
                    _classifications = (From c In root.Descendants() Where c.Name.LocalName = "classification"
                                        Select CType(New MaterialClassification(c, _filePath), IMaterialClassification)).ToArray()
                Else
                    _classifications = New IMaterialClassification() {}
                End If
            End If
            Return _classifications
        End Get
    End Property

    ''' <summary>
    ''' Reads the file again.
    ''' </summary>
    Public Sub Read()
        _classifications = Nothing
        Dim classifications = Me.Classifications
    End Sub

    ''' <summary>
    ''' The materials of all classifications of the file.
    ''' </summary>
    Public ReadOnly Property AllMaterials As IEnumerable(Of IMaterialInfo)
        Get
            Return Classifications.SelectMany(Function(c) c.Materials)
        End Get
    End Property

    Private Class MaterialClassification
        Implements IMaterialClassification

        Private ReadOnly _name As String
        Private ReadOnly _materials As IMaterialInfo()

        Public Sub New(ByVal element As XElement, ByVal databasePath As String)
            _name = CStr(element.Attribute("name"))
            _materials = (From m In element.Elements() Where m.Name.LocalName = "material"
                          Select CType(New MaterialInfo(databasePath, m), IMaterialInfo)).ToArray()
        End Sub

        Public ReadOnly Property Name As String Implements IMaterialClassification.Name
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Materials As IMaterialInfo() Implements IMaterialClassification.Materials
            Get
                Return _materials
            End Get
        End Property
    End Class
End Class

''' <summary>
''' A material: its name, the full name it was created from and the custom properties its
''' database entry carries.
''' </summary>
Public Class MaterialInfo
    Implements IMaterialInfo

    Private ReadOnly _fullName As String
    Private ReadOnly _name As String
    Private ReadOnly _customProperties As IMaterialCustomProperty()

    Public Sub New(ByVal fullName As String)
        _fullName = fullName
        _name = fullName
        _customProperties = New IMaterialCustomProperty() {}
    End Sub

    Friend Sub New(ByVal databasePath As String, ByVal element As XElement)
        _name = CStr(element.Attribute("name"))
        _fullName = databasePath & "|" & _name
        _customProperties = (From p In element.Descendants() Where p.Name.LocalName = "prop"
                             Select CType(New MaterialCustomProperty(p), IMaterialCustomProperty)).ToArray()
    End Sub

    Public ReadOnly Property Name As String Implements IMaterialInfo.Name
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property FullName As String Implements IMaterialInfo.FullName
        Get
            Return _fullName
        End Get
    End Property

    Public ReadOnly Property CustomProperties As IMaterialCustomProperty() Implements IMaterialInfo.CustomProperties
        Get
            Return _customProperties
        End Get
    End Property

    Private Class MaterialCustomProperty
        Implements IMaterialCustomProperty

        Private ReadOnly _element As XElement

        Public Sub New(ByVal element As XElement)
            _element = element
        End Sub

        Public ReadOnly Property Name As String Implements IMaterialCustomProperty.Name
            Get
                Return CStr(_element.Attribute("name"))
            End Get
        End Property

        Public ReadOnly Property Value As String Implements IMaterialCustomProperty.Value
            Get
                Return CStr(_element.Attribute("value"))
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IMaterialCustomProperty.Description
            Get
                Return CStr(_element.Attribute("description"))
            End Get
        End Property

        Public ReadOnly Property Units As String Implements IMaterialCustomProperty.Units
            Get
                Return CStr(_element.Attribute("units"))
            End Get
        End Property
    End Class
End Class
