''' <summary>
''' Event data holding the parameter whose value changed; the reference is set once at construction.
''' </summary>
Public Class ParameterValueChangedEventArgs : Inherits EventArgs
    Private ReadOnly _parameter As IParameter

    Public ReadOnly Property Parameter As IParameter
        Get
            Return Me._parameter
        End Get
    End Property

    Public Sub New(parameter As IParameter)
        MyBase.New()
        Me._parameter = parameter
    End Sub
End Class
