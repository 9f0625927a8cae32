''' -----------------------------------------------------------------------------
''' Begin Class:        LanguageNotSetException
''' 
''' <summary>
''' Thrown when a translation is requested before a language has been set
''' </summary>
''' -----------------------------------------------------------------------------
Public Class LanguageNotSetException
    Inherits ApplicationException

    ''' <summary>
    ''' Carries no message; TranslateForm and String throw it while no language is selected.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
