''' <summary>
''' User account with an inherited Id, name, initials, email, full name, login status and a UserData
''' string.
''' </summary>
Public Interface IEpdmUser
    Inherits IEpdmObject
    ReadOnly Property Name As String
    ReadOnly Property Initials As String
    ReadOnly Property Email As String
    ReadOnly Property FullName As String
    ReadOnly Property IsLoggedIn As Boolean
    ReadOnly Property UserData As String
End Interface
