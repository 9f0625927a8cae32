Imports System.ComponentModel
Imports System.Runtime.Serialization

''' <summary>
''' Represents a command opening document. 
''' </summary>
<DataContract, CommandType(CommandType.Open), SelectionType(SelectionType.Document), SelectionType(SelectionType.Component)>
Public Class OpenDocumentCommand
    Inherits DocumentCommand

    ''' <summary>
    ''' Creates new instance of the <see cref="OpenDocumentCommand" /> class. 
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates new instance of the <see cref="OpenDocumentCommand" /> class with specified file name.
    ''' </summary>
    ''' <param name="fileName">Name of the file.</param>
    Public Sub New(fileName As String)
        MyBase.New(fileName)
    End Sub

    ''' <summary>
    ''' Off unless set; as a DataMember it survives serialization, unlike the flags on several
    ''' other commands here.
    ''' </summary>
    Private _maximizeWindow As Boolean
    ''' <summary>
    ''' Gets or sets value indicating if Active Window should be maximized after window completed.
    ''' </summary>
    <DataMember, CommandArgument()> <Category("Behavior")> <DisplayName("MaximizeWindow")>
    <Description("Maximize document window after complemted.")>
    Public Property MaximizeWindow() As Boolean
        Get
            Return Me._maximizeWindow
        End Get
        Set(value As Boolean)
            Me._maximizeWindow = value
        End Set
    End Property

    ''' <summary>
    ''' Gets string representation of the instance of <see cref="OpenDocumentCommand" />.
    ''' </summary>
    ''' <returns>String in format Open &lt;path&gt;</returns>
    Public Overrides Function ToString() As String
        ' Shows the effective name with prefix, suffix and directory applied; rooted names
        ' appear unchanged, and an unset file name leaves nothing after "Open".
        Return $"Command {Index}: Open {EffectiveFileName}"
    End Function

End Class
