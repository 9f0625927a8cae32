' Holds a text value and, when executed, copies that text to the Windows clipboard between the
' base class's executing and executed notifications. Setting Value also keeps CanExecute matched
' to whether there is text to copy.
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class CopyToClipboardCommand
    Inherits CommandPresenterBase

    ' fields
    Private _value As String

    ' constructors
    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer,
                   localizationPath As String)

        MyBase.New(serviceContainer,
                   localizationPath)

    End Sub

    ' properties
    Public Property Value As String
        Get
            Return Me._value
        End Get
        Set(ByVal value As String)

            If Not String.Equals(Me._value,
                                 value) Then

                Me._value = value
                MyBase.OnPropertyChanged(New PropertyChangedEventArgs("Value"))

            End If

            ' CanExecute is recomputed on every set, even when the value did not change, so it is
            ' False for Nothing or "" and True for any other text.
            If String.IsNullOrEmpty(Me._value) Then

                MyBase.CanExecute = False

            Else

                MyBase.CanExecute = True

            End If

        End Set
    End Property

    ' methods
    Protected Overrides Sub DoExecute(parameter As Object)

        MyBase.OnExecuting(EventArgs.Empty)

        Clipboard.SetDataObject(New DataObject(DataFormats.Text, Me._value))

        MyBase.OnExecuted(EventArgs.Empty)

    End Sub

End Class
