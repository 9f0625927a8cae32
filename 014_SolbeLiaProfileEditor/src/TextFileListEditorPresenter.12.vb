Imports SolbeLia.ObveVik

''' <summary>
''' 	The presenter for the text file section editor.
''' </summary>
Public Class TextFileListEditorPresenter

    Inherits ListEditorPresenter(Of TextFileSection)

#Region " Public Constructors "

    ''' <summary>
    ''' 	Initializes a new instance of the <see cref="TextFileListEditorPresenter"/> class.
    ''' </summary>

    Public Sub New()
    End Sub

#End Region

End Class
