' Sets the display scale of a named drawing view, or failing that a sheet, in the active drawing,
' and defines the serializable exceptions its checks raise. Execute validates in a fixed order:
' positive ViewScale, open document, drawing type, non-empty ObjectName. Only then does it select
' by name, trying DRAWINGVIEW before SHEET. An explicit numerator and denominator take precedence
' over the decimal ViewScale, and DoSelectionOnly stops right after selection. Where an exception
' class holds a value, it writes that value to SerializationInfo and reads it back under the same
' key.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksAlias = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
    Public Class SetViewScaleCommandImplementation
        Inherits ModelingCommandImplementation(Of SetViewScaleCommand)

        Friend Sub New(info As SetViewScaleCommand, context As DocumentContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Sub Execute(token As Threading.CancellationToken)
            ' This check comes first, so a zero or negative ViewScale fails even when a positive
            ' numerator and denominator would have been used, or when only selection was
            ' requested.
            If Command.ViewScale <= 0 Then
                Throw New InvalidViewScaleException("View scale is invalid: " & Command.ViewScale, Command.EffectiveSelectionName, Command.ViewScale)
            End If

            Dim solidWorksModelDocument = GetActiveModel()
            If solidWorksModelDocument Is Nothing Then
                Throw New NoActiveDocumentException()
            Else
                ' ModelDoc2.GetType returns the document kind as a swDocumentTypes_e value; parts
                ' and assemblies are rejected here.
                If solidWorksModelDocument.GetType() <> swDocumentTypes_e.swDocDRAWING Then
                    Throw New InvalidDocumentTypeException("Failed to set density: document is not drawing document.")
                Else
                    Dim passedViewOrComponentName = Command.ObjectName

                    If String.IsNullOrEmpty(Command.ObjectName) Then
                        Throw New SelectionFailedException("Selection failed: object name is not defined.", Command.ObjectName)
                    Else
                        ' A view is tried first; only if nothing castable to View is at index 1 is
                        ' the name tried again as a sheet.
                        SelectById(solidWorksModelDocument, Command.ObjectName, "DRAWINGVIEW")

                        Dim selectionManager = CType(solidWorksModelDocument.SelectionManager, SelectionMgr)
                        Dim drawingView = CType(selectionManager.GetSelectedObject6(1, -1), SolidWorksAlias.View)

                        If drawingView Is Nothing Then
                            SelectById(solidWorksModelDocument, Command.ObjectName, "SHEET")

                            Dim drawingSheet = CType(selectionManager.GetSelectedObject6(1, -1), SolidWorksAlias.Sheet)
                            If drawingSheet Is Nothing Then
                                Throw New SelectionFailedException("Failed to select view or sheet by id: " & Command.ObjectName, Command.ObjectName)
                            Else
                                ' Selection-only requests return with the sheet still selected,
                                ' skipping the rebuild and ClearSelection at the end.
                                If Command.DoSelectionOnly Then
                                    Return
                                Else
                                    ' Both values must be positive for the ratio form. Numerator 1
                                    ' and denominator 2 give a 1:2 sheet scale, while numerator 0
                                    ' falls back to ViewScale over 1, so ViewScale 0.5 also gives
                                    ' 1:2.
                                    If Command.ScaleNumerator > 0 And Command.ScaleDenominator > 0 Then
                                        drawingSheet.SetScale(Command.ScaleNumerator, Command.ScaleDenominator, False, False)
                                    Else
                                        drawingSheet.SetScale(Command.ViewScale, 1, False, False)
                                    End If
                                End If
                            End If
                        Else
                            If Command.DoSelectionOnly Then
                                Return
                            Else
                                If Command.ScaleNumerator > 0 And Command.ScaleDenominator > 0 Then
                                    ' The view takes its ratio as a two-element array, numerator
                                    ' first.
                                    Dim scaleRatio As Double() = {Command.ScaleNumerator, Command.ScaleDenominator}
                                    drawingView.ScaleRatio = scaleRatio
                                Else
                                    ' ScaleDecimal takes the single factor, for example 2.0 for a
                                    ' 2:1 view.
                                    drawingView.ScaleDecimal = Command.ViewScale
                                End If
                            End If
                        End If

                        ' Both scaling paths reach this rebuild, so the new scale is applied to
                        ' the drawing before the selection is dropped.
                        solidWorksModelDocument.ForceRebuild3(True)
                        solidWorksModelDocument.ClearSelection()
                    End If
                End If
            End If
        End Sub


    End Class

    ''' <summary>
    ''' Carries only a message; GetObjectData adds nothing beyond the base class.
    ''' </summary>
    <Serializable()>
    Public Class InvalidDocumentTypeException
        Inherits ModelingException

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub
    End Class

    ''' <summary>
    ''' Keeps the view scale alongside the message and selection name passed to SelectionException.
    ''' </summary>
    <Serializable()>
    Public Class SettingViewScaleFailedException
        Inherits SelectionException

        Dim _viewScale As Double


        Public Sub New(
            message As String, selectionName As String,
            viewScale As Double)

            MyBase.New(message, selectionName)

            Me._viewScale = viewScale
        End Sub

        ''' <summary>
        ''' Reads the scale under the key "Density", the same key GetObjectData writes, so the two
        ''' must change together for a serialization round trip to work.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo,
                          context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)

            Me._viewScale = info.GetDouble("Density")
        End Sub

        Public ReadOnly Property ViewScale As Double
            Get
                Return _viewScale
            End Get
        End Property


        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo,
                                           context As System.Runtime.Serialization.StreamingContext)

            MyBase.GetObjectData(info, context)

            info.AddValue("Density", _viewScale)
        End Sub
    End Class

    ''' <summary>
    ''' Derives from SettingDensityFailedException and hands it the rejected scale as the third
    ''' constructor argument; Execute raises it when ViewScale is not positive.
    ''' </summary>
    <Serializable()>
    Public Class InvalidViewScaleException
        Inherits SettingDensityFailedException

        Public Sub New(
            message As String, selectionName As String,
            density As Double)

            MyBase.New(message, selectionName, density)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo,
                          context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)
        End Sub

        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo,
                                           context As System.Runtime.Serialization.StreamingContext)

            MyBase.GetObjectData(info, context)
        End Sub
    End Class

End Namespace
