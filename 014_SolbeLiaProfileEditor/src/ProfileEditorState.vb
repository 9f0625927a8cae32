Imports SolbeLia.ObveVik
Imports System.IO
Imports SolbeLia.Library.Common
Imports System.Runtime.Serialization

''' <summary>
''' Class responsible of serializing/deserializing the state of the profile editor.
''' </summary>
<Serializable>
Public Class ProfileEditorState

    '''<summary>
    ''' The file extension to use when reading/writing the state of the profile editor.
    '''</summary>
    Private Const FileExtension As String = ".state"

    '''<summary>
    ''' Backing field for <see cref="SelectedSectionId"/>
    '''</summary>
    Private _selectedSectionId As String

    '''<summary>
    ''' Backing field for <see cref="IsExpanded"/>
    '''</summary>
    Private _isExpanded As New Dictionary(Of String, Boolean)

    ''' <summary>
    ''' gets or sets the selected section id in the profile editor.
    ''' </summary>
    Private Property SelectedSectionId As String
        Get
            Return _selectedSectionId
        End Get
        Set(value As String)
            _selectedSectionId = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether the given section is expanded when visible.
    ''' </summary>
    ''' <param name="section">The section to analyze.</param>
    ''' <returns><b>True</b> if the section is expanded by default when visible, false otherwise.</returns>
    Default Public Property IsExpanded(section As ProfileSection) As Boolean
        Get
            ' Returns the default value if the dictionary of expanded sections does not contain the given section.
            If _isExpanded.ContainsKey(section.Id) Then
                Return _isExpanded(section.Id)

            Else
                ' Initializes the value as well since we look it up.
                _isExpanded(section.Id) = False

                ' Unknown sections read as collapsed, and the stored False entry is saved with the
                ' rest.
                Return False
            End If
        End Get

        Set(value As Boolean)
            _isExpanded(section.Id) = value
        End Set
    End Property

    ''' <summary>
    ''' Serializes this state for the given mode.
    ''' </summary>
    ''' <param name="mode">The mode used to find the file.</param>
    Public Sub Serialize(mode As ProfileEditorMode)
        ' The state file path swaps the extension of the database file name for ".state", so
        ' "Tools.db" gives "Tools.state" in the same folder.
        Dim fileRes = Path.ChangeExtension(mode.Profile.DatabaseFileName, FileExtension)

        ' FileMode.Create overwrites any earlier state file rather than appending to it.
        Using fs As New FileStream(fileRes, FileMode.Create)
            ' The class is marked Serializable, so all of its fields are written, including the
            ' private dictionary of expanded states keyed by section Id.
            Dim formatter As New DataContractSerializer(GetType(ProfileEditorState))
            formatter.WriteObject(fs, Me)
        End Using
    End Sub

    ''' <summary>
    ''' Deserializes a profile editor state.
    ''' </summary>
    ''' <param name="mode">Profile editor mode instanciating this state.</param>
    ''' <returns>The state found or a default (new instance) state if nothing was found.</returns>
    Public Shared Function Deserialize(mode As ProfileEditorMode) As ProfileEditorState
        ' This must derive the path exactly as Serialize does, or saved state is never found.
        Dim fileRes = Path.ChangeExtension(mode.Profile.DatabaseFileName, FileExtension)

        If File.Exists(fileRes) Then
            ' Only SerializationException is caught; IO errors reach the caller.
            Try
                Using fs As New FileStream(fileRes, FileMode.Open)
                    Dim formatter As New DataContractSerializer(GetType(ProfileEditorState))
                    Return CType(formatter.ReadObject(fs), ProfileEditorState)
                End Using
            Catch ex As SerializationException
                ' Something went wrong in serialization, just return a new state.
                Return New ProfileEditorState
            End Try

        Else
            Return New ProfileEditorState
        End If
    End Function
End Class
