' Text-file path command of the OpenTextFile type. Its FileHandle override binds to the Handle
' name with the Set handle type.
Imports System.Runtime.Serialization

<DataContract>
<CommandType(CommandType.OpenTextFile)>
<SelectionType(SelectionType.Unknown)>
Public Class OpenTextFileCommand
    Inherits TextFilePathCommand

#Region "Properties"

    <ObjectHandle(NameOf(Handle), ObjectHandleType.Set)>
    Public Overrides Property FileHandle As TextFileHandle

#End Region

End Class
