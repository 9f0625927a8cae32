Imports System.ComponentModel
Imports System.Runtime.Serialization

''' <summary>
'''    Represents a command activating sheet of drawing document. 
''' </summary>
<DataContract, CommandType(CommandType.ActivateSheet), SelectionType(SelectionType.DrawingSheet)>
Public Class ActivateSheetCommand
    Inherits SelectionCommand

    ''' <summary>
    ''' Creates new instance of the <see cref="ActivateSheetCommand" /> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates new instance of the <see cref="ActivateSheetCommand" /> class with specified sheet name.
    ''' </summary>
    Public Sub New(selectionName As String, sheetName As String)
        MyBase.New(selectionName)
        _sheetName = sheetName
    End Sub

    Private _sheetName As String
    ''' <summary>
    ''' Gets or sets name of the sheet to activate.
    ''' </summary>
    <DataMember, CommandArgument> <ObjectName(True)> <Category("Behavior")>
    <DisplayName("Sheet name"), Description("Name of the sheet to activate.")>
    Public Property SheetName As String
        Get
            Return _sheetName
        End Get
        Set(value As String)
            _sheetName = value
        End Set
    End Property

    ''' <summary>
    ''' The effective selection is the sheet name, not the selection name passed to the base
    ''' constructor, so an unset sheet name leaves the effective selection null or empty.
    ''' </summary>
    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            Return SheetName
        End Get
    End Property

    ''' <summary>
    ''' Value reports the sheet name too, so it and EffectiveSelectionName always return the
    ''' same string.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return SheetName
        End Get
    End Property

End Class
