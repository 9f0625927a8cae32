''' <summary>
''' Reports value changes of the parameters it hands out, and keeps the uncommitted parameters of
''' its document in step with their state.
''' </summary>
Partial Public Class ParameterDictionary

    Public Event ParameterValueChanged As EventHandler(Of Interfaces.Cad.ParameterValueChangedEventArgs)

    Private Sub Watch(ByVal result As Interfaces.Cad.IParameter)
        Dim p As Parameter = TryCast(result, Parameter)
        If p Is Nothing Then Return
        AddHandler p.ValueChanged, Sub(sender, e) RaiseEvent ParameterValueChanged(Me, New Interfaces.Cad.ParameterValueChangedEventArgs(p))
        Dim doc As Document = TryCast(_document, Document)
        If doc IsNot Nothing Then AddHandler p.StateChanged, Sub(sender, e) doc.OnParameterStateChanged(p)
    End Sub
End Class
