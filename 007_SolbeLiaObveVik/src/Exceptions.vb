Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A list a variable or an activity names is not in the profile.
    ''' </summary>
    Public Class ListNotFoundException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

    ''' <summary>
    ''' A folder the profile or the user named does not exist.
    ''' </summary>
    Public Class FolderNotFoundException
        Inherits IO.DirectoryNotFoundException

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

End Namespace
