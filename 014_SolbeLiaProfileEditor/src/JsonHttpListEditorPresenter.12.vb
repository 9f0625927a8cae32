Imports SolbeLia.ObveVik

''' <summary>
''' 	The presenter for the JSON HTTP list section editor.
''' </summary>
Public Class JsonHttpListEditorPresenter

    Inherits ListEditorPresenter(Of JsonHttpListSection)

#Region " Public Constructors "

    ''' <summary>
    ''' 	Initializes a new instance of the <see cref="JsonHttpListEditorPresenter"/> class.
    ''' </summary>

    Public Sub New()
    End Sub

#End Region

End Class
