' Holds the settings for inserting a BOM table for a selected drawing view, part or assembly, with
' the template path as its only value. Value and BomTemplateFullPath read the same field, so
' setting the property changes what Value reports. The selection name given to the constructor is
' exposed through EffectiveSelectionName after passing through ComponentSelectionName.
Imports SolbeLia.Interfaces.Application
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Runtime.Serialization

''' <summary>
''' Represents a command that inserts a Bill of Materials (BOM) table into a drawing.
''' </summary>
<DataContract()>
<CommandType(CommandType.InsertBom)> _
<SelectionType(SelectionType.DrawingView)> _
<SelectionType(SelectionType.Part)> _
<SelectionType(SelectionType.Assembly)> _
Public Class InsertBomCommand
    Inherits SelectionCommand

    ''' <summary>
    ''' Backing field shared by Value and BomTemplateFullPath; it stays Nothing until the setter
    ''' assigns it.
    ''' </summary>
    Private _bomTemplateFullPath As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal selectionName As String)
        MyBase.New(selectionName)
    End Sub

    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

#Region " Command Value "

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return _bomTemplateFullPath
        End Get
    End Property

    <DataMember()>
    <CommandArgument()>
    <Value(True)>
    <Category("Behavior")>
    <DisplayName("BOM Template")>
    <Description("Full file path of the BOM template")>
    Public Property BomTemplateFullPath As String
        Get
            Return _bomTemplateFullPath
        End Get
        Set(value As String)
            _bomTemplateFullPath = value
        End Set
    End Property

#End Region

End Class
