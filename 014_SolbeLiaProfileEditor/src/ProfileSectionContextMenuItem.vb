''' <summary>
''' Generic menu item that returns the base SectionPresenter typed as T. Subclasses can then reach
''' their own section's members without casting at each use.
''' </summary>
Public Class ProfileSectionContextMenuItem(Of T As ProfileSectionPresenter)
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(section As T)
        MyBase.New(section)
    End Sub

    Friend Sub New(parent As ProfileSectionContextMenuItem, localizationPath As String)
        MyBase.New(parent, localizationPath)
    End Sub

    Public Overloads ReadOnly Property Section As T
        Get
            Return MyBase.SectionPresenter
        End Get
    End Property

End Class
