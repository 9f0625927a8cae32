' Code-behind for the configuration grid view: it builds its XAML controls, then attaches the
' given presenter through the inherited TableView property.
Imports SolbeLia.Library.ObveVik

Namespace SolbeLia.ObveVik.View
    Partial Public Class ConfigurationGridView
        Inherits SolbeLia.ObveVik.View.TableView

#Region "Constructors"

        Public Sub New(the_model As TableViewPresenter)

            ' This call is required by the designer.
            InitializeComponent()

            TableView = the_model

        End Sub

#End Region

    End Class
End Namespace
