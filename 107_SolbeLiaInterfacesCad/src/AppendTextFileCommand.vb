' Base for commands that add text through a file handle. The Text argument is returned as the
' command's Value. FileHandle is bound to the inherited Handle name with the Reference handle
' type.
Imports System.Runtime.Serialization

<System.Runtime.Serialization.DataContract()>
Public MustInherit Class AppendTextFileCommand
    Inherits TextFileCommand

#Region "Properties"

    <DataMember>
    <CommandArgument>
    <Value(False)>
    Public Property Text As String

    <ObjectHandle(NameOf(Handle), ObjectHandleType.Reference)>
    Public Property FileHandle As TextFileHandle

#End Region

#Region "Overrides"

    Public Overrides ReadOnly Property Value As Object
        Get
            Return Text
        End Get
    End Property

#End Region

End Class
