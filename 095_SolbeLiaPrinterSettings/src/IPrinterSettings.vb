' Defines a contract for listing installed printers, exposing temporary, per-user and all-users
' data paths, switching printers on or off as a whole, keeping a set of string keys, and saving or
' loading that state to a path, either directly or as a named XML section, each with a Boolean
' result.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing.Printing


Public Interface IPrinterSettings

    Function GetInstalledPrinters() As String()
    Sub Dispose()
    ReadOnly Property TempDirectory() As String
    ReadOnly Property AllUsersApplicationDataPath() As String
    ReadOnly Property UserApplicationDataPath() As String

    Property PrintersEnabled() As Boolean
    Sub Add(ByVal key As String)
    Sub Remove(ByVal key As String)
    Sub Clear()
    Function Save(ByVal path As String) As Boolean
    Function Load(ByVal path As String) As Boolean
    Function LoadXml(ByVal path As String, ByVal sectionName As String) As Boolean
    Function SaveXml(ByVal path As String, ByVal sectionName As String) As Boolean

End Interface '  IPrinterSettings
