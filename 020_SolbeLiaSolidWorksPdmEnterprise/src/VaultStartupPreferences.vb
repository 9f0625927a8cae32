''' <summary>
''' Defines exception types for vault connection failures, for failing to read this machine's vault
''' views, and for a path that lies under no vault view; VaultConnection.GetVaultNameFromPath throws
''' the last two. NotLoggedInException derives from VaultConnectionException, so handlers for the
''' base also catch it. The constructors only forward to their base.
''' </summary>
Public Class VaultConnectionException
       Inherits Exception

       Public Sub New()
           MyBase.New()
       End Sub

	Public Sub New(msg As String)
		MyBase.New(msg)
	End Sub

	Public Sub New(msg As String, innerEx As Exception)
		MyBase.New(msg, innerEx)
	End Sub
End Class

   Public Class VaultViewsNotFoundException
       Inherits Exception

       Public Sub New()
           MyBase.New()
       End Sub

       Public Sub New(msg As String)
           MyBase.New(msg)
       End Sub

       Public Sub New(msg As String, innerEx As Exception)
           MyBase.New(msg, innerEx)
       End Sub
   End Class

   Public Class VaultViewNotFoundException
       Inherits Exception

       Public Sub New()
           MyBase.New()
       End Sub

       Public Sub New(msg As String)
           MyBase.New(msg)
       End Sub

       Public Sub New(msg As String, innerEx As Exception)
           MyBase.New(msg, innerEx)
       End Sub
   End Class

Public Class NotLoggedInException
	Inherits VaultConnectionException

	Public Sub New()
		MyBase.New()
	End Sub
   End Class
