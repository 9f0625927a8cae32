' Appends a generated directory name for the current BOM row to the string builder on top of the
' stack, using the generator chosen by GeneratorRef. It contributes text inside a composing
' sequence such as the file-name sequence of SaveDocumentAs.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace SolbeLia.ObveVik
    <Designer("SolbeLia.ObveVik.Activities.GenerateDirectoryNameDesigner, SolbeLia.ObveVik.Activities")>
    Public Class GenerateDirectoryName
        Inherits ActivityBase

        Public Property GeneratorRef As String

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim resources = New ResourceStacks(context)
            Dim cw As ObveVik.Api.ObveVik = resources.ObveVik.Peek()

            ' On cancellation it returns before MyBase.Execute and without completing, so nothing
            ' is appended.
            If (cw IsNot Nothing AndAlso cw.CancellationToken.IsCancellationRequested) Then
                Return
            End If

            MyBase.Execute(context)
            Dim builder As IStringBuilder = resources.StringBuilder.Peek()
            Dim row As BomRow = resources.BomRow.Peek()

            If cw IsNot Nothing AndAlso builder IsNot Nothing Then
                builder.Append(cw.GenerateDirectoryName(row, Me.GeneratorRef))
            End If

            MyBase.OnCompleted(context, Nothing)
        End Sub
    End Class
End Namespace
