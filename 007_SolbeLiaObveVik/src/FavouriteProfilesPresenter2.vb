Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The favourite profiles of the home mode, in the themed look.
    ''' </summary>
    Public Class FavouriteProfilesPresenter2
        Inherits FavouriteProfilesPresenter

        Public Sub New(mode As HomeMode)
            MyBase.New(mode)
        End Sub

    End Class

End Namespace
