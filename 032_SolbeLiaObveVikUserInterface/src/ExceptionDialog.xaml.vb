#Region " Imports "

Imports System.Windows

#End Region

''' <summary>
''' Shows a message and, below it, the full text of the exception it came from.
''' </summary>
Partial Public Class ExceptionDialog

#Region " Constructors "

    Public Sub New(ByVal exception As Exception, ByVal message As String)
        InitializeComponent()
        MessageTextBlock.Text = message
        DetailsTextBox.Text = exception.ToString()
    End Sub

    Public Sub New(ByVal exception As Exception)
        Me.New(exception, exception.Message)
    End Sub

#End Region

#Region " Methods "

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

#End Region

End Class
