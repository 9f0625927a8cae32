' Command that targets a file through the handle named by its Handle argument. That name is also
' reported as ObjectName, and Value is always Nothing. FileHandle is bound to the same name with
' the Get handle type, so this command looks up a handle rather than storing one.
Imports System.Runtime.Serialization

<DataContract>
<CommandType(CommandType.CloseFile)>
<SelectionType(SelectionType.Unknown)>
Public Class CloseFileCommand
    Inherits Command

#Region "Properties"

    <DataMember>
    <CommandArgument>
    <ObjectName(False)>
    Public Property Handle As String

    <ObjectHandle(NameOf(Handle), ObjectHandleType.Get)>
    Public Property FileHandle As FileHandle

#End Region

#Region "Overrides"

    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Handle
        End Get
    End Property

#End Region

End Class
