
Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Base of ApplicationExecutionContext, SaveAsModeExecutionContext, MakeIndependentPreExecutioncontext.
    ''' </summary>
    Public MustInherit Class CustomActionExecutionContext

        Public Overridable ReadOnly Property Application() As Application
            Get
                Return Nothing
            End Get
        End Property
        Public Overridable ReadOnly Property Mode() As DocumentManagerMode
            Get
                Return Nothing
            End Get
        End Property
        Public Overridable ReadOnly Property Selections As IEnumerable(Of Item)
            Get
                Return Nothing
            End Get
        End Property
        Friend Overridable Function CreateSteps(stepDefinitions As IEnumerable(Of CustomActionStepSection)) As IEnumerable(Of CustomActionStep)
            Return Nothing
        End Function
    End Class

End Namespace
