' Saves each pre-processed component's referenced document under a new name built from the General
' section's FileExtension and TargetDirectoryName settings and the document's own file name.
' Missing settings or an empty file name make it return quietly, without saving or recording a
' result. Child-processing decisions are left to the base class.
Imports SolbeLia.Interfaces

<ComponentProcessor()> _
Public Class SaveDocumentAsProcessor
    Inherits ComponentProcessor

    Public Sub New()
        MyBase.New(GetType(SaveDocumentAsProcessor))
    End Sub

    Public Sub New(ByVal source As XElement)
        MyBase.New(source)
    End Sub

    Protected Overrides Sub PreProcessComponent(ByVal component As Component)
        MyBase.PreProcessComponent(component)

        'Get extension of the file to be exported
        Dim strExtension As String = Me.Settings.Sections("General").Settings("FileExtension").Value
        If String.IsNullOrEmpty(strExtension) Then
            Exit Sub
        Else
            ' A leading dot is added if absent, so "pdf" becomes ".pdf".
            If Not strExtension.StartsWith(".") Then
                strExtension = "." & strExtension
            End If
        End If

        'Get the target path
        Dim strTargetPath As String = Me.Settings.Sections("General").Settings("TargetDirectoryName").Value
        If String.IsNullOrEmpty(strTargetPath) Then
            Exit Sub
        Else
            ' With target "D:\Export", document "Housing.asm" and extension "pdf", the saved path
            ' is "D:\Export\Housing.pdf".
            If Not strTargetPath.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                strTargetPath = strTargetPath & System.IO.Path.DirectorySeparatorChar
            End If
        End If

        'Get the document's filename without extension
        Dim strFileNameWithoutExtension As String = System.IO.Path.GetFileNameWithoutExtension(component.ReferencedDocument.FileName)
        If String.IsNullOrEmpty(strFileNameWithoutExtension) Then
            Exit Sub
        End If

        'Save the documnent
        component.ReferencedDocument.SaveAs(strTargetPath & strFileNameWithoutExtension & strExtension)

    End Sub

    Protected Overrides Sub PostProcessComponent(ByVal component As Component)
        MyBase.PostProcessComponent(component)
    End Sub

    Protected Overrides Function ShouldProcessChildComponents(ByVal component As Component) As Boolean
        Return MyBase.ShouldProcessChildComponents(component)
    End Function

End Class
