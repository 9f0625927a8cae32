' Appends a generated file name for the current BOM row to the top string builder, picking the
' generator by GeneratorRef, so it can feed an id or file-name composing sequence.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace SolbeLia.ObveVik
    <Designer("SolbeLia.ObveVik.Activities.GenerateFileNameDesigner, SolbeLia.ObveVik.Activities")>
    Public Class GenerateFileName
        Inherits ActivityBase


        ''' <summary>
        ''' Passed unchanged to ObveVik.GenerateFileName to select the generator.
        ''' </summary>
        Public Property GeneratorRef As String

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim resources = New ResourceStacks(context)
            Dim cw As ObveVik.Api.ObveVik = resources.ObveVik.Peek()

            ' A cancelled run returns before MyBase.Execute and without completing, so no text is
            ' added.
            If (cw IsNot Nothing AndAlso cw.CancellationToken.IsCancellationRequested) Then
                Return
            End If

            MyBase.Execute(context)
            Dim builder As IStringBuilder = resources.StringBuilder.Peek()
            Dim row As BomRow = resources.BomRow.Peek()
            ' Without a row, ObveVik or builder nothing is appended, but the activity still
            ' completes.
            If row IsNot Nothing AndAlso cw IsNot Nothing AndAlso builder IsNot Nothing Then
                builder.Append(cw.GenerateFileName(row, Me.GeneratorRef))
            End If

            MyBase.OnCompleted(context, Nothing)
        End Sub
    End Class
End Namespace
