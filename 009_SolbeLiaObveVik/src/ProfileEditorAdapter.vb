Namespace SolbeLia.ObveVik
''' <summary>
''' Provides sections with methods for making changes in the active profile to launch the editors for the active profile.
''' </summary>
''' <remarks>
''' When a profile is opened in the editor the changes should be applied to the open profile and the visuals updated from there.
''' </remarks>
Public Class ProfileEditorAdapter
  ''' <summary>
  ''' Initializes the <see cref="ProfileEditorAdapter"/> class by referencing functions to access the methods needed.
  ''' </summary>
  ''' <param name="getProfile">Function that gets the current profile.</param>
  ''' <param name="requestEditor">Action that opens an editor.</param>
  ''' <param name="userMadeChanges">Function that returns a function that marks the current profile as changed when invoked.</param>
  Public Shared Sub Initialize(getProfile As Func(Of Profile), requestEditor As Action(Of ProfileSection, EditorClosedDelegate), userMadeChanges As Func(Of Action))
    ' Each call replaces all three delegates. Until the first call the fields stay Nothing and the
    ' public properties return Nothing, so callers must check before invoking.
    _getProfile = getProfile
    _requestEditor = requestEditor
    _userMadeChanges = userMadeChanges
  End Sub
  Private Shared _getProfile As Func(Of Profile)
  Private Shared _userMadeChanges As Func(Of Action)
  Private Shared _requestEditor As Action(Of ProfileSection, EditorClosedDelegate)

  ''' <summary>
  ''' Returns a wrapper function around the MarkAsChanged method to mark the current profile as changed.
  ''' </summary>
  Public Shared ReadOnly Property UserMadeChanges() As Func(Of Action)
    Get
      ' This is a factory: invoke it to get the Action, then invoke that Action to mark the
      ' profile as changed.
      Return _userMadeChanges
    End Get
  End Property

  ''' <summary> 
  ''' Function that visually displays the requested editor, entirely up to the Cad implementation. 
  ''' </summary>
  ''' <remarks>This implementation is used to open editors such as MDF and shared bolt connections, which require opening sub-content defined on the client.</remarks>
  Public Shared ReadOnly Property RequestEditor() As Action(Of ProfileSection, EditorClosedDelegate)
    Get
      Return _requestEditor
    End Get
  End Property

  ''' <summary>
  ''' Gets the current profile.
  ''' </summary>
  Private Shared ReadOnly Property Profile() As Profile
    Get
      ' Calls the registered getter on every read rather than caching, and yields Nothing instead
      ' of throwing when no getter is registered.
      Profile = If(_getProfile Is Nothing, Nothing, _getProfile.Invoke)
    End Get
  End Property
End Class
End Namespace
