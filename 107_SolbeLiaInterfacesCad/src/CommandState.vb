' Execution states of a command, serializable as data contract enum members.
Imports System.Runtime.Serialization

<DataContract>
Public Enum CommandState As Integer
    <EnumMember>
    Pending = 0
    <EnumMember>
    Executing = 1
    <EnumMember>
    Executed = 2
    <EnumMember>
    Failed = 3
End Enum
