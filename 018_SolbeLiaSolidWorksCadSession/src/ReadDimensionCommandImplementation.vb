' Reads one named dimension from the active SolidWorks model and writes its value back onto the
' command. Execute needs both an active model and a matching parameter, and it throws a dedicated
' exception when either is missing. It then converts the value according to the dimension's
' parameter type.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
    Public Class ReadDimensionCommandImplementation
        Inherits ModelingCommandImplementation(Of ReadDimensionCommand)

        Friend Sub New(info As ReadDimensionCommand, context As DocumentContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Sub Execute(token As Threading.CancellationToken)
            Dim activeModel = GetActiveModel()
            If activeModel Is Nothing Then
                Throw New NoActiveDocumentException
            End If

            ' The name is first passed through VerifyParameterSuffix for the active model before
            ' the parameter is looked up.
            Dim dimension = DirectCast(activeModel.Parameter(DimensionCommandImplementation.VerifyParameterSuffix(activeModel, Command.EffectiveDimensionName)), Dimension)
            If dimension Is Nothing Then
                ' The message shows the effective name, and the plain DimensionName goes in as the
                ' second argument.
                Throw New DimensionNotFoundException("Dimension not found: " & Command.EffectiveDimensionName,
                                                     Command.DimensionName)
            End If

            ' Dimension types other than the three listed leave DimensionValue unchanged.
            Select Case dimension.GetType
                Case Global.SolidWorks.Interop.swconst.swDimensionParamType_e.swDimensionParamTypeDoubleLinear
                    ' SystemValue is in SolidWorks system units (metres), so 1000 turns it into
                    ' millimetres: 0.025 becomes 25.
                    Command.DimensionValue = dimension.SystemValue * 1000
                Case Global.SolidWorks.Interop.swconst.swDimensionParamType_e.swDimensionParamTypeUnknown
                    ' Unknown-type parameters get the same metre-to-millimetre scaling as linear
                    ' ones.
                    Command.DimensionValue = dimension.SystemValue * 1000
                Case Global.SolidWorks.Interop.swconst.swDimensionParamType_e.swDimensionParamTypeDoubleAngular
                    ' Angular dimensions use Value instead of SystemValue, and no factor of 1000
                    ' is applied.
                    Command.DimensionValue = dimension.Value
            End Select
        End Sub

    End Class
End Namespace
