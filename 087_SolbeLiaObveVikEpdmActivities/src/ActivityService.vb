Imports System.Runtime.Serialization
Imports SolbeLia.ObveVik.Activities.Api

Namespace Global.SolbeLia.ObveVik.ActivityService.Interfaces

    ''' <summary>
    ''' Kinds of value an EPDM add-in command hands to a workflow. The add-in's service proxy
    ''' carries the same names.
    ''' </summary>
    <DataContract>
    Public Enum CommandVariableType
        <EnumMember> FileId = 0
        <EnumMember> FolderId = 1
        <EnumMember> FolderPath = 4
        <EnumMember> ParentFolderId = 8
        <EnumMember> UserId = 10
        <EnumMember> SelectionFileNames = 32
        <EnumMember> SelectionFileIds = 33
        <EnumMember> SelectionFolderId = 34
        <EnumMember> SelectionFolderName = 35
        <EnumMember> SelectionFilePath = 36
    End Enum

    ''' <summary>
    ''' One typed value of a command argument.
    ''' </summary>
    <DataContract>
    Public Class CommandVariable
        <DataMember> Public Property [Type] As CommandVariableType
        <DataMember> Public Property Value As String
    End Class

    ''' <summary>
    ''' One argument of an EPDM add-in command: the values of one selected file or folder.
    ''' </summary>
    <DataContract>
    Public Class CommandData
        Implements IEpdmCommandArgument

        <DataMember> Public Property Variables As IEnumerable(Of CommandVariable)
    End Class

End Namespace

Namespace Global.SolbeLia.ObveVik.ActivityService

    ''' <summary>
    ''' The arguments of one EPDM add-in command, as handed to a workflow.
    ''' </summary>
    Public Class EpdmAddinCommandArguments
        Implements IEpdmCommandArgumentList

        Public Property Arguments As IEnumerable(Of Interfaces.CommandData)
    End Class

End Namespace
