' Builds one horizontal toolbar strip by drawing each icon image of an IconSet side by side into a
' temporary PNG file. GetToolbarSize first opens every icon to sum the widths and insist on one
' common height, and CreateToolbarImage then reopens them in the same order to draw them. Each
' generated path is recorded, and Dispose deletes those files, so callers must finish with the
' image before disposing the generator. A height mismatch surfaces as
' ToolbarIconGeneratorException before any file is created.
Option Strict On

Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class ToolbarIconGeneratorException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class

Public Class ToolbarIconGenerator
    Implements IDisposable

    ''' <summary>
    ''' Paths of every PNG this instance has created; exposed by GeneratedFiled and deleted from
    ''' disk in Dispose.
    ''' </summary>
    Private ReadOnly _genratedFiles As New List(Of String)
    Private _disposedValue As Boolean ' To detect redundant dispose calls

#Region "Public Interface"

    Public ReadOnly Property GeneratedFiled As IEnumerable(Of String)
        Get
            Return Me._genratedFiles
        End Get
    End Property

    Public Function CreateToolbarImage(ByVal iconSet As IconSet) As String

        Dim toolbarSize As List(Of Integer) = Me.GetToolbarSize(iconSet)

        ' An empty icon set gives Nothing, and no file is created.
        If toolbarSize Is Nothing OrElse toolbarSize.Count = 0 Then
            Return Nothing
        End If

        Dim width As Integer = toolbarSize.First
        Dim height As Integer = toolbarSize.Last

        ' GetTempFileName creates an empty .tmp file, which is deleted so that only its name is
        ' reused with a .png extension.
        Dim toolbarImageFilename As String = System.IO.Path.GetTempFileName()
        System.IO.File.Delete(toolbarImageFilename)
        toolbarImageFilename = toolbarImageFilename.Replace(".tmp", ".png")

        ' Recorded before drawing, so Dispose removes the file whichever later step fails; Dispose
        ' checks that the file exists first.
        _genratedFiles.Add(toolbarImageFilename)

        Using toolbarImage As New Drawing.Bitmap(width, height)
        Using g As Graphics = Graphics.FromImage(toolbarImage)

            Dim currentX As Integer = 0

            For Each iconDefintion As IconDefinition In iconSet.Icons

                Using img = System.Drawing.Image.FromFile(iconDefintion.Path)

                    ' The three points map to the upper-left, upper-right and lower-left corners
                    ' of the destination, so each icon is drawn at its own size starting at
                    ' currentX.
                    Dim destPoints() As Point = {New Point(currentX, 0), New Point(currentX + img.Width, 0), New Point(currentX, img.Height)}
                    g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                    g.SmoothingMode = SmoothingMode.HighQuality
                    g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
                    g.DrawImage(img, New List(Of Point)(destPoints).ToArray)

                    ' Example: icons 16 and 24 pixels wide are drawn at x 0 and x 16, filling a
                    ' 40-pixel strip.
                    currentX += img.Width

                End Using

            Next
        End Using

        ' Saved only after the Graphics has been released, so all drawing is complete before the
        ' file is written.
        toolbarImage.Save(toolbarImageFilename)
        End Using

        Return toolbarImageFilename

    End Function

#End Region

#Region "Implementation Details"

    Private Function GetToolbarSize(ByVal iconset As IconSet) As List(Of Integer)
        Dim size As New List(Of Integer)
        Dim height As Integer = 0
        Dim width As Integer = 0

        'get total width
        For Each iconDefintion As IconDefinition In iconset.Icons

            Using img = System.Drawing.Image.FromFile(iconDefintion.Path)

                'make sure the height is always the same
                If height = 0 Then
                    height = img.Height
                ElseIf img.Height <> height Then
                    Throw New ToolbarIconGeneratorException($"Icon {iconDefintion.OriginalFileName} is not properly sized: should be {height}, is {img.Height}.")
                End If

                ' Add to width
                width += img.Width

            End Using

        Next

        ' create image
        If height = 0 Then
            ' Height stays 0 when there are no icons or only zero-height images, which
            ' CreateToolbarImage treats as nothing to build.
            Return Nothing
        Else
            size.Add(width)
            size.Add(height)
            Return size
        End If

    End Function

#End Region

#Region " IDisposable Support "

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposedValue Then
            If disposing Then
                ' Delete all created files:
                For Each fileName As String In Me._genratedFiles

                    If File.Exists(fileName) Then
                        Try
                            ' Delete failures, such as a file that is still locked, are ignored so
                            ' that one undeletable file doesn't stop the rest.
                            File.Delete(fileName)
                        Catch ex As Exception
                        End Try
                    End If

                Next

            End If

            Me._disposedValue = True
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
