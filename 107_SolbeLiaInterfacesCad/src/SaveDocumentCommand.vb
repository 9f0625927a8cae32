Imports System.Runtime.Serialization

''' <summary>
''' Represents a command used to save document. 
''' </summary>
<DataContract, CommandType(CommandType.Save), SelectionType(SelectionType.Document)>
Public Class SaveDocumentCommand
    Inherits SaveDocumentAsCommand

    ''' <summary>
    '''  Creates new instance of the <see cref="SaveDocumentCommand" /> class.
    ''' </summary>
    Public Sub New()
    End Sub

End Class


''' <summary>
''' Represents a command used to save document using the new name.
''' </summary>
''' <remarks>Setting values of properties of this class will not change states of the commands used to save other depedent components.</remarks>
<DataContract, CommandType(CommandType.SaveAs), SelectionType(SelectionType.Document)>
Public Class SaveDocumentAsCommand
    Inherits DocumentCommand


    ''' <summary>
    ''' Creates new instance of the <see cref="SaveDocumentAsCommand" /> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates new instance of the <see cref="SaveDocumentAsCommand" /> class with specified file name.
    ''' </summary>
    ''' <param name="fileName">Name of file to which document should be saved.</param>
    Public Sub New(fileName As String)
        MyBase.New(fileName)
    End Sub

    ''' <summary>
    '''  Gets string representation of the instance of <see cref="SaveDocumentAsCommand" /> class.
    ''' </summary>
    ''' <returns>String in format "Save active document as &lt;path&gt;"</returns>
    Public Overrides Function ToString() As String
        ' The test uses the raw FileName: empty means the active document, otherwise the
        ' effective name is shown. SaveDocumentCommand inherits this text, so with a file name
        ' set it also reads "Save document as".
        If String.IsNullOrEmpty(FileName) Then
            Return $"Command {Index}: Save active document"
        Else
            Return $"Command {Index}: Save document as {EffectiveFileName}"
        End If
    End Function

    ''' <summary>
    ''' IsEnabled has no field of its own; it is the inverse of IsDisabled, so setting either
    ''' changes both.
    ''' </summary>
    <CommandArgument(True), Value(True)>
    Public Property IsEnabled() As Boolean
        Get
            Return Not Me.IsDisabled
        End Get
        Set(value As Boolean)
            Me.IsDisabled = Not value
        End Set
    End Property

    ''' <summary>
    ''' None of these flags is a DataMember, so each is False both on construction and after
    ''' deserialization.
    ''' </summary>
    Private _createDirectory As Boolean
    ''' <summary>
    ''' Gets or sets value indicating if actual folder should be checked if entire directory path should be created before.
    ''' </summary>
    <CommandArgument(True)>
    Public Property CreateDirectory() As Boolean
        Get
            Return Me._createDirectory
        End Get
        Set(value As Boolean)
            Me._createDirectory = value
        End Set
    End Property

    Private _saveReferencedDocuments As Boolean
    ''' <summary>
    ''' Get or sets value indicating related (depedent) documents e.g dependent components of an assembly should also be saved along with active document, if applicable.
    ''' </summary>
    <CommandArgument(True)>
    Public Property SaveReferencedDocuments() As Boolean
        Get
            Return Me._saveReferencedDocuments
        End Get
        Set(value As Boolean)
            Me._saveReferencedDocuments = value
        End Set
    End Property

    Private _includeDrawings As Boolean
    ''' <summary>
    ''' Get or sets value indicating associated document e.g drawing files for components of an assembly should also be saved along with active document, if applicable.
    ''' </summary>
    <CommandArgument(True)>
    Public Property IncludeDrawings() As Boolean
        Get
            Return Me._includeDrawings
        End Get
        Set(value As Boolean)
            Me._includeDrawings = value
        End Set
    End Property
End Class
