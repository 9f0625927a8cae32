' Declares five workflow activities, each deriving from EpdmDataObjectField and passing one
' CommandVariableType to its base constructor, with Integer as the field type for the folder and
' user ids and String for the names and paths.
Imports SolbeLia.ObveVik.ActivityService.Interfaces
Imports SolbeLia.ObveVik.Activities.Api

<ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class SelectionFolderId
    Inherits EpdmDataObjectField(Of Integer)

    Public Sub New()
        MyBase.New(CommandVariableType.SelectionFolderId)
    End Sub

End Class

<ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class SelectionFolderName
    Inherits EpdmDataObjectField(Of String)
    Public Sub New()
        MyBase.New(CommandVariableType.SelectionFolderName)
    End Sub
End Class

<ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class SelectionFolderPath
    Inherits EpdmDataObjectField(Of String)
    Public Sub New()
        ' This class's name differs from its variable: it binds CommandVariableType.FolderPath,
        ' not a SelectionFolderPath value.
        MyBase.New(CommandVariableType.FolderPath)
    End Sub
End Class

<ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class SelectionFilePath
    Inherits EpdmDataObjectField(Of String)
    Public Sub New()
        MyBase.New(CommandVariableType.SelectionFilePath)
    End Sub
End Class

<ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class SelectionUserId
    Inherits EpdmDataObjectField(Of Integer)
    Public Sub New()
        ' Likewise bound to CommandVariableType.UserId rather than a Selection-prefixed value.
        MyBase.New(CommandVariableType.UserId)
    End Sub
End Class
