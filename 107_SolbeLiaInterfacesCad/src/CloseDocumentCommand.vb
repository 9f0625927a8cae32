Imports System.ComponentModel
Imports System.Runtime.Serialization

''' <summary>
'''    Represents a command closing document. 
''' </summary>
<DataContract, CommandType(CommandType.Close), SelectionType(SelectionType.Document), SelectionType(SelectionType.Component)>
Public Class CloseDocumentCommand
    Inherits DocumentCommand

    ''' <summary>
    '''    Creates new instance of the <see cref="CloseDocumentCommand" /> class. 
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates new instance of the <see cref="CloseDocumentCommand" /> class with specified file.
    ''' </summary>
    ''' <param name="fileName">Name of the file.</param>
    Public Sub New(fileName As String)
        MyBase.New(fileName)
    End Sub


    ''' <summary>
    ''' Gets string representation of the instance of <see cref="CloseDocumentCommand" />.
    ''' </summary>
    ''' <returns>String in format Close &lt;path&gt;</returns>
    Public Overrides Function ToString() As String
        ' Shows the name after prefix, suffix and directory are applied; with no file name set
        ' the text ends right after "Close".
        Return $"Command {Index}: Close {EffectiveFileName}"
    End Function


    ''' <summary>
    ''' CloseAll has no DataMember attribute, so it is left out of the data contract and reads
    ''' False after deserialization.
    ''' </summary>
    Private _closeAll As Boolean
    ''' <summary>
    ''' Gets or sets value indicating if other documents opend by AutoDesk Inventor (like add-in files etc) should be closed along the main document.
    ''' </summary>
    <CommandArgument(True)>
    Public Property CloseAll() As Boolean
        Get
            Return Me._closeAll
        End Get
        Set(value As Boolean)
            Me._closeAll = value
        End Set
    End Property

End Class
