' Closes EditorPresenter over DatabaseConnectionSectionPresenter; this declaration adds no
' members, so its behavior comes from the base.
Imports SolbeLia.ObveVik
Imports SolbeLia.Library.Application
Imports System.Data.SqlClient
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common

Public Class DatabaseConnectionEditorPresenter
    Inherits EditorPresenter(Of DatabaseConnectionSectionPresenter)

End Class
