' Declares the application class, built entirely on the library's ApplicationBase.
Namespace SolbeLia.ObveVik
    Public Class Application
        Inherits Library.Application.ApplicationBase

    End Class
End Namespace
