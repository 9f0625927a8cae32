' Disposable scope that changes value sources for the time a value is written. While it is alive,
' the variable's ValueSource is Any. Its custom property targets take the given value source when
' one is supplied. Dispose restores both. The steps wrap each assignment in a Using block built
' around this class.
Namespace SolbeLia.ObveVik
	Friend Class VariableValueSourceHack
		Implements IDisposable

		Private disposedValue As Boolean

		Private _variable As VariableProxy
		Private _oldValueSources As ObveVik.Activities.Api.VariableValueSource()
		Private _targets As VariableTargetSection()
		Private _oldVariableValueSource As ObveVik.Activities.Api.VariableValueSource

		''' <summary>
		''' Without an explicit source, the proxy source's ValueSource is used. When there is no
		''' proxy source, the value source is Any.
		''' </summary>
		Friend Sub New(ByVal v As VariableProxy)
			Me.New(v, GetValueSource(v))
		End Sub

		Private Shared Function GetValueSource(v As VariableProxy) As ObveVik.Activities.Api.VariableValueSource
			Return If(v.ProxySource Is Nothing, ObveVik.Activities.Api.VariableValueSource.Any, v.ProxySource.ValueSource)
		End Function

		Friend Sub New(ByVal variable As VariableProxy, ByVal valueSource As ObveVik.Activities.Api.VariableValueSource?)
			' Only custom property targets are captured and changed. The target set is fixed here,
			' so targets added later are never restored.
			_targets = variable.WriteValueTo.Where(Function(t) TypeOf t Is CustomPropertyVariableTargetSection).Cast(Of CustomPropertyVariableTargetSection).ToArray
			' Saved in the same order as _targets, so index i restores target i.
			_oldValueSources = _targets.Select(Function(t) t.ValueSource).ToArray

			_oldVariableValueSource = variable.ValueSource

			' A value source of Nothing leaves the targets unchanged, but the variable is still
			' forced to Any below.
			If valueSource.HasValue Then
				For i As Integer = 0 To _targets.Length - 1
					_targets(i).ValueSource = valueSource.Value
				Next
			End If
			variable.ValueSource = ObveVik.Activities.Api.VariableValueSource.Any

			_variable = variable
		End Sub

		' IDisposable
		Protected Overridable Sub Dispose(disposing As Boolean)
			' disposedValue makes a second Dispose do nothing. _variable is cleared, so a repeated
			' restore could not run anyway.
			If Not disposedValue Then
				If disposing Then
					For i As Integer = 0 To _targets.Length - 1
						_targets(i).ValueSource = _oldValueSources(i)
					Next

					_variable.ValueSource = _oldVariableValueSource
					_variable = Nothing
				End If

				disposedValue = True
			End If
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code. Put cleanup code in 'Dispose(disposing As Boolean)' method
			Dispose(disposing:=True)
			GC.SuppressFinalize(Me)
		End Sub
	End Class
End Namespace
