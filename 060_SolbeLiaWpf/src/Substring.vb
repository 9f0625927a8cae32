#Region " Imports "

Imports System.Windows

#End Region ' Imports


''' <summary>
''' Represents substring of a string in the <see cref="StringSplitter"/> object.
''' </summary>
Public Class Substring

    Inherits DependencyObject


#Region " Declarations "


    ''' <summary>
    ''' Stores the <see cref="StringSplitter"/> object which owns this instance.
    ''' </summary>
    Private _splitter As StringSplitter


#End Region ' Declarations


#Region " Construction and Destruction "

    ''' <summary>
    ''' Friend, so substrings are created only inside this assembly with an owning splitter;
    ''' Splitter must not be Nothing because OnPropertyChanged uses it.
    ''' </summary>
    Friend Sub New(ByVal Splitter As StringSplitter)
        Me._splitter = Splitter
    End Sub

#End Region ' Construction and Destruction


#Region " Properties "

    ''' <summary>
    ''' Gets the string splitter which owns this instance.
    ''' </summary>
    Friend ReadOnly Property Splitter() As StringSplitter
        Get
            Return Me._splitter
        End Get
    End Property

    ''' <summary>
    ''' Specifies the substring value.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(String), GetType(Substring), New FrameworkPropertyMetadata(Nothing))
    ''' <summary>
    ''' The default is Nothing, unlike the splitter's String.Empty; Concatenate treats both as
    ''' empty.
    ''' </summary>
    Public Property Value() As String
        Get
            Return CType(Me.GetValue(ValueProperty), String)
        End Get
        Set(ByVal value As String)
            Me.SetValue(ValueProperty, value)
        End Set
    End Property


#End Region ' Properties


#Region " Methods "

    ''' <summary>
    ''' Trigger update of <see cref="StringSplitter.Value"/> only if <see cref="Value"/> is changed..
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If e.Property Is ValueProperty Then
            ' Every change rebuilds the owner's Value from all substrings; while the owner is
            ' splitting, its guard turns this call into a no-op.
            Me.Splitter.Concatenate()
        End If

    End Sub


#End Region ' Methods

End Class
