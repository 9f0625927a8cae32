' Converts a number from the unit the CAD document currently uses into a caller-chosen SI
' multiplier. Each subclass picks the quantity through GetUnitScale. Execute reads the document's
' unit for that scale through GetDocumentUnit and the GetMultiplier overloads, rejects units that
' have no mapping, and hands the value to UnitConverter. The result goes to the Result argument
' and, when a handler is set, to ResultDelegate, which must finish before the activity completes.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Cad
Imports System.Activities
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    ''' <summary> Base class for any conversion activity to convert
    ''' a value into one of the active units in the CAD document. </summary>
    Public MustInherit Class ConvertToUnit
        Inherits DocumentActivity

        ''' <summary>
        ''' Selects which document unit is read and which exponent UnitConverter applies; the shown
        ''' subclasses override only this.
        ''' </summary>
        Protected MustOverride Function GetUnitScale() As UnitScale

        ''' <summary>
        ''' Value to be converted.
        ''' </summary>
        <Category("Input")>
        <Description("Value")>
        Public Property Value As InArgument(Of Double)

        ''' <summary>
        ''' Target unit
        ''' </summary>
        <RequiredArgument>
        <Category("Input")>
        <Description("TargetUnit")>
        Public Property TargetUnit As InArgument(Of Integer)

        ''' <summary> The value as a SI value </summary>
        <Category("Output")>
        <Description("Converted value")>
        Public Property Result As OutArgument(Of Double)


        ''' <summary>
        ''' Optional; when it has a handler, it receives the converted value under the key Result,
        ''' and the activity completes only after the handler finishes.
        ''' </summary>
        Public Property ResultDelegate As ConversionResultDelegate

        ''' <summary>
        ''' Each overload maps a document unit enum to an SIMultiplier; any unit not listed returns
        ''' the enum's default value through Nothing, which Execute then compares with None.
        ''' </summary>
        Private Function GetMultiplier(unit As LengthUnit) As SIMultiplier
            Select Case unit
                Case LengthUnit.Centimeter : Return SIMultiplier.Centi
                Case LengthUnit.Meter : Return SIMultiplier.Unit
                Case LengthUnit.Millimeter : Return SIMultiplier.Milli
                Case LengthUnit.Nanometer : Return SIMultiplier.Nano
                Case Else : Return Nothing
            End Select
        End Function

        Private Function GetMultiplier(unit As VolumeUnit) As SIMultiplier
            Select Case unit
                Case VolumeUnit.CentimeterCubed : Return SIMultiplier.Centi
                Case VolumeUnit.MeterCubed : Return SIMultiplier.Unit
                Case VolumeUnit.MillimeterCubed : Return SIMultiplier.Milli
                Case Else : Return Nothing
            End Select
        End Function

        Private Function GetMultiplier(unit As MassUnit) As SIMultiplier
            Select Case unit
                Case MassUnit.Kilogram : Return SIMultiplier.Unit
                ' A pound has no SI multiplier, so it is reported as not implemented.
                Case MassUnit.Pound : Return Nothing
                Case MassUnit.Gram : Return SIMultiplier.Milli
                Case Else : Return Nothing
            End Select
        End Function


        Protected Overrides Sub Execute(context As NativeActivityContext)
            If IsCancellationRequested(context) Then
                Return
            End If
            MyBase.Execute(context)

            If IsEnabled.Get(context) = False Then
                OnCompleted(context)
                Return
            End If

            ' The Document argument must hold a DocumentReference; a missing document stops the
            ' activity with an exception before any conversion happens.
            Dim doc = DirectCast(Document.Get(context), DocumentReference)
            If doc Is Nothing Then
                Throw New ArgumentNullException("Document", "Document is not set.")
            End If

            Dim toConvert As Double = Value.Get(context)

            Dim scale As Interfaces.Cad.UnitScale = GetUnitScale()

            ' The integer argument is cast straight to SIMultiplier, so it must hold that enum's
            ' underlying value rather than a document unit code.
            Dim target = CType(TargetUnit.Get(context), SIMultiplier)
            Dim documentUnit = GetDocumentUnit(doc, scale)

            If documentUnit = SIMultiplier.None Then
                Throw New ArgumentException("Document unit not implemented.")
            End If

            Dim converter As New UnitConverter()
            converter.Scale = scale

            ' UnitConverter raises its factor to the difference between the integer values of the
            ' target and the document unit.
            Dim converted As Double = converter.Convert(toConvert, documentUnit, target)

            Result.Set(context, converted)

            ' Without a usable delegate the activity completes at once; otherwise OnCompleted runs
            ' as the delegate's completion callback.
            If ResultDelegate Is Nothing OrElse ResultDelegate.Handler Is Nothing Then
                OnCompleted(context)
            Else
                Dim args As New Dictionary(Of String, Object)
                args("Result") = converted
                context.ScheduleDelegate(ResultDelegate, args,
                                         AddressOf OnCompleted, Nothing)
            End If

        End Sub

        ''' <summary>
        ''' Area reads the document's linear unit and relies on UnitConverter's scale-dependent
        ''' exponent; scales not listed return the default multiplier.
        ''' </summary>
        Private Function GetDocumentUnit(doc As DocumentReference, us As UnitScale) As SIMultiplier
            Select Case us
                Case UnitScale.LinearProperty : Return GetMultiplier(doc.Document.GetUnitLinear())
                Case UnitScale.MassPropertyMass : Return GetMultiplier(doc.Document.GetUnitMassPropMass())
                Case UnitScale.AreaProperty : Return GetMultiplier(doc.Document.GetUnitLinear())
                Case UnitScale.MassPropertyVolume : Return GetMultiplier(doc.Document.GetUnitMassPropMassVolume())
                Case Else : Return Nothing
            End Select
        End Function

    End Class

End Namespace
