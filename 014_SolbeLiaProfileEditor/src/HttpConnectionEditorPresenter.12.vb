Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml

''' <summary>
''' 	The presenter for the connection section editor.
''' </summary>
Public Class HttpConnectionEditorPresenter

    Inherits EditorPresenter(Of HttpConnectionSectionPresenter)

#Region " Public Constructors "

    ''' <summary>
    ''' 	Initializes a new instance of the <see cref="HttpConnectionEditorPresenter"/> class.
    ''' </summary>

    Public Sub New()
    End Sub

#End Region

#Region " Protected Methods "

    ''' <summary>
    ''' 	Creates a root section without providing a parent.
    ''' </summary>
    ''' <param name="elementName">The element name.</param>
    ''' <returns>The root section if the element name is supported.</returns>
    Protected Overrides Function CreateRootSection(ByVal elementName As String) As ISection

        Select Case elementName

            Case HttpConnectionSection.ElementName

                ' Each call builds a new section with no parent, so separate root requests
                ' never share one instance.
                Return New HttpConnectionSection()

        End Select

        ' Any element name other than HttpConnectionSection.ElementName yields Nothing, so
        ' this presenter creates no other section type.
        Return Nothing

    End Function

#End Region

End Class
