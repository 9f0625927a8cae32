' Base for text-file commands. The Handle argument names the file handle, and it is also reported
' as ObjectName unless a subclass overrides that.
Imports System.Runtime.Serialization

<System.Runtime.Serialization.DataContract()>
Public MustInherit Class TextFileCommand
    Inherits Command

#Region "Properties"

    <DataMember>
    <CommandArgument>
    <ObjectName(False)>
    Public Property Handle As String


#End Region

#Region "Overrides"

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Handle
        End Get
    End Property

#End Region

End Class
