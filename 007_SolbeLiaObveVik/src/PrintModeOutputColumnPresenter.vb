' Shows one print-mode output section as a column of a table view grid. Id and Name are read from
' the section on every access, so the column always reflects the section's current values.
Namespace SolbeLia.ObveVik

    Public Class PrintModeOutputColumnPresenter
        Inherits TableViewColumnPresenter

        Private ReadOnly _section As PrintModeOutputSection

        ''' <summary>
        ''' Friend, so only code in the same assembly can create these columns.
        ''' </summary>
        Friend Sub New(grid As TableViewGridPresenter, section As PrintModeOutputSection)
            MyBase.New(grid)

            _section = section
        End Sub

        Public ReadOnly Property Section() As PrintModeOutputSection
            Get
                Return _section
            End Get
        End Property

        Public Overrides ReadOnly Property Id() As String
            Get
                Return _section.Id
            End Get
        End Property

        Public Overrides ReadOnly Property Name() As String
            Get
                Return Section.Name
            End Get
        End Property
    End Class
End Namespace
