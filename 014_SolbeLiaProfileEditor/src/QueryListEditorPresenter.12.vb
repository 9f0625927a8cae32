Imports SolbeLia.ObveVik

''' <summary>
''' 	The presenter for the query list section editor.
''' </summary>
Public Class QueryListEditorPresenter

    Inherits ListEditorPresenter(Of QueryListSection)

#Region " Public Constructors "

    ''' <summary>
    ''' 	Initializes a new instance of the <see cref="QueryListEditorPresenter"/> class.
    ''' </summary>

    Public Sub New()
    End Sub

#End Region

End Class
