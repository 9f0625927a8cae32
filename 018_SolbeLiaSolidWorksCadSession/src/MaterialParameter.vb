' Reads and writes two part-level parameters through the SolidWorks API: a material name and a
' comma-separated color. Material works on the bodies of a cut-list folder when the parameter's
' feature sits under a cut-list item, and otherwise on the whole part for one configuration. It
' stores its value as "reference|name" in Expression, with the name alone in EvaluatedValue. Color
' converts between native material property doubles from 0 to 1 and shown integers from 0 to 255.
' It reads them from the native feature when there is one, else from the part document or an
' assembly's root component. Both classes override ReadValue and WriteValue of their base
' Parameter.
Option Explicit On
Option Infer Off

Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.swconst
Imports SolidWorksAlias = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
''' <summary>
''' Exposes a body or part material as a parameter; reads and writes use the same folder lookup by
''' the parent feature's name and the same "reference|name" expression form.
''' </summary>
Public Class Material
    Inherits Parameter

    Friend Sub New(ByVal info As IParameterInfo, ByVal configuration As IConfiguration)
        MyBase.New(info, configuration)
    End Sub

    ''' <summary>
    ''' Returns ParameterValue.Empty when no material name is found, or in the part path when no
    ''' configuration is set; otherwise reference "Lib" and name "Steel" give Expression "Lib|Steel"
    ''' and EvaluatedValue "Steel".
    ''' </summary>
    Protected Overrides Function ReadValue() As ParameterValue
        Dim value As ParameterValue = ParameterValue.Empty
        Dim configurationName As String = String.Empty
        Dim materialValue As String = String.Empty
        Dim materialReference As String = String.Empty
        ' A cut-list item parent means the material belongs to bodies in a folder rather than to
        ' the part, so the body path is taken.
        If (Me.Info.Feature.ParentFeature IsNot Nothing) AndAlso Me.Info.Feature.ParentFeature.Type = FeatureType.CutListItem Then
            Dim thePartDoc As SolidWorksAlias.PartDoc = CType(Me.Info.Feature.Document, SolbeLia.SolidWorks.CadSession.Document).NativeDocument
            ' Without an explicit configuration the document's active one is read, so the result
            ' follows whichever configuration is active at call time.
            If Me.Configuration Is Nothing Then configurationName = Me.Info.Feature.Document.ActiveConfigurationName Else configurationName = Me.Configuration.Name

            'Get folder feature from name
            Dim nFeature As SolidWorksAlias.Feature = thePartDoc.FeatureByName(Me.Info.Feature.ParentFeature.Name)
            Dim nTypeName As String = nFeature.GetTypeName2()
            Dim typeExists As Boolean = False

            ' Only these five folder type names are treated as body folders; any other type leaves
            ' the value empty.
            If nTypeName = "SolidBodyFolder" Or nTypeName = "SurfaceBodyFolder" Or nTypeName = "CutListFolder" Or nTypeName = "SubWeldFolder" Or nTypeName = "SubAtomFolder" Then
                typeExists = True
            End If

            If typeExists = True Then
                Dim nFeatureFolder As SolidWorksAlias.BodyFolder = Nothing
                nFeatureFolder = nFeature.GetSpecificFeature2
                'Just use the first body in the cut list, it will return the first material found.
                If nFeatureFolder.GetBodyCount > 0 Then
                    Dim nBodies As Object() = nFeatureFolder.GetBodies
                    Dim nBody As Object
                    For Each nBody In nBodies
                        ' Nothing entries are skipped, and no body after the first non-null one is
                        ' consulted, so a folder with mixed materials reports only the first.
                        If nBody IsNot Nothing Then
                            ' GetMaterialPropertyName fills materialReference through its second
                            ' argument while returning the material name.
                            materialValue = CType(nBody, SolidWorksAlias.Body2).GetMaterialPropertyName(configurationName, materialReference)
                            Exit For
                        End If
                    Next nBody
                    ' An empty name leaves the value Empty even when a reference came back.
                    If Not String.IsNullOrEmpty(materialValue) Then
                        value.Expression = materialReference & "|" & materialValue
                        value.EvaluatedValue = materialValue
                    End If
                End If
            End If
        Else
            ' Part-level material needs an explicit configuration; unlike the cut-list path there
            ' is no fallback to the active one.
            If Me.Configuration Is Nothing Then Return value
            configurationName = Me.Configuration.Name
            materialValue = CType(CType(Me.Info.Feature.Document, SolbeLia.SolidWorks.CadSession.Document).NativeDocument, SolidWorksAlias.PartDoc).GetMaterialPropertyName2(configurationName, materialReference)
            If Not String.IsNullOrEmpty(materialValue) Then
                value.Expression = materialReference & "|" & materialValue
                value.EvaluatedValue = materialValue
            End If
        End If
        Return value
    End Function


    ''' <summary>
    ''' Writes a "reference|name" expression back, either to every body of a cut-list folder or to
    ''' the part in one configuration.
    ''' </summary>
    Protected Overrides Sub WriteValue(ByVal value As ParameterValue)
        ' Comparing with a fresh read first means no native call is made, and no save flag is set,
        ' when the requested value equals the current one.
        If Me.ReadValue.Equals(value) Then Return
        Dim expression As String = value.Expression
        ' A Nothing expression becomes empty, so Split yields one empty part and both fields stay
        ' empty; "Steel" alone would set the reference to "Steel" and leave the name empty.
        If expression Is Nothing Then expression = String.Empty
        Dim materialReference As String = String.Empty
        Dim materialValue As String = String.Empty
        Dim separator As Char = "|"c
        ' Split on '|'. The first part becomes the reference and the second the material name.
        ' Further parts are ignored, and missing parts stay empty.
        Dim values As Queue(Of String) = New Queue(Of String)(expression.Split(separator))
        If values.Count > 0 Then materialReference = values.Dequeue()
        If values.Count > 0 Then materialValue = values.Dequeue()
        If values.Count > 0 Then values.Dequeue()

        'Assign material only to the specified configuration
        Dim strConfig As String = String.Empty
        ' strConfig stays empty when no configuration is given; only the cut-list path replaces it
        ' with the active configuration name.
        If Me.Configuration IsNot Nothing Then strConfig = Me.Configuration.Name
        Try

            ' Same cut-list test and folder lookup as ReadValue, so reads and writes address the
            ' same folder.
            If (Me.Info.Feature.ParentFeature IsNot Nothing) AndAlso Me.Info.Feature.ParentFeature.Type = FeatureType.CutListItem Then
                ' Both variables hold the same native document, used as ModelDoc2 for selection
                ' and as PartDoc for setting the material.
                Dim nModDoc As SolidWorksAlias.ModelDoc2 = CType(Me.Info.Feature.Document, SolbeLia.SolidWorks.CadSession.Document).NativeDocument
                Dim thePartDoc As SolidWorksAlias.PartDoc = CType(Me.Info.Feature.Document, SolbeLia.SolidWorks.CadSession.Document).NativeDocument
                If Me.Configuration Is Nothing Then strConfig = Me.Info.Feature.Document.ActiveConfigurationName


                'Get folder feature from name
                Dim nFeature As SolidWorksAlias.Feature = thePartDoc.FeatureByName(Me.Info.Feature.ParentFeature.Name)
                Dim nTypeName As String = nFeature.GetTypeName2()
                Dim typeExists As Boolean = False

                ' Only these folder type names are written to; for any other type the write does
                ' nothing.
                If nTypeName = "SolidBodyFolder" Or nTypeName = "SurfaceBodyFolder" Or nTypeName = "CutListFolder" Or nTypeName = "SubWeldFolder" Or nTypeName = "SubAtomFolder" Then
                    typeExists = True
                End If

                If typeExists = True Then
                    Dim nFeatureFolder As SolidWorksAlias.BodyFolder = Nothing
                    nFeatureFolder = nFeature.GetSpecificFeature2
                    If nFeatureFolder.GetBodyCount > 0 Then
                        Dim nBodies As Object() = nFeatureFolder.GetBodies
                        Dim nBody As Object
                        ' Unlike ReadValue, each non-null body in the folder is written, not just
                        ' the first.
                        For Each nBody In nBodies
                            If nBody IsNot Nothing Then
                                Dim body2 As SolidWorksAlias.Body2 = CType(nBody, SolidWorksAlias.Body2)
                                ' Clearing first, and passing False as the append argument to
                                ' SelectByID2, leaves only this body selected when
                                ' SetMaterialPropertyName2 runs.
                                nModDoc.ClearSelection2(True)
                                'Select body by body name
                                nModDoc.Extension.SelectByID2(body2.Name, "SOLIDBODY", 0, 0, 0, False, 0, Nothing, 0)
                                'assign material to body
                                thePartDoc.SetMaterialPropertyName2(strConfig, materialValue, materialReference)

                            End If
                        Next nBody
                    End If
                End If

            Else
                ' Part path: the material is set for strConfig on the whole part, and the document
                ' is then flagged as changed.
                CType(CType(Me.Info.Feature.Document, SolbeLia.SolidWorks.CadSession.Document).NativeDocument, SolidWorksAlias.PartDoc).SetMaterialPropertyName2(strConfig, materialValue, materialReference)
                Me.Info.Feature.Document.SetSaveFlag()
            End If


        Catch e As Exception
            Throw
        End Try
    End Sub

End Class

''' <summary>
''' Shows material property values as comma-separated integers from 0 to 255 over native doubles
''' from 0 to 1.
''' </summary>
Public Class Color
    Inherits Parameter
    ''' <summary>
    ''' Scale between native 0-to-1 doubles and shown integer fields.
    ''' </summary>
    Const maxColorValue As Integer = 255
    Friend Sub New(ByVal info As IParameterInfo, ByVal configuration As IConfiguration)
        MyBase.New(info, configuration)
    End Sub

    ''' <summary>
    ''' Reads from the native feature when there is one. Otherwise it reads a part's own values, or
    ''' for an assembly the root component's values in the configuration named by Configuration,
    ''' which must then be set. Any other document type returns Empty, and only EvaluatedValue is
    ''' filled.
    ''' </summary>
    Protected Overrides Function ReadValue() As ParameterValue
        Dim result As New ParameterValue
        Dim nativeFeature As SolidWorksAlias.Feature = CType(Me.Info.Feature, SolbeLia.SolidWorks.CadSession.Feature).NativeFeature
        Dim nativeMaterialValues As ArrayList = Nothing

        If nativeFeature Is Nothing Then
            Dim itsDocument As SolidWorksAlias.ModelDoc2 = CType(Me.Info.Feature.Document, SolbeLia.SolidWorks.CadSession.Document).NativeDocument

            If itsDocument IsNot Nothing Then
                ' GetType here is the SolidWorks document type, not the .NET type.
                Select Case itsDocument.GetType()
                    Case swDocumentTypes_e.swDocPART
                        nativeMaterialValues = New ArrayList(CType(itsDocument.MaterialPropertyValues, Array))
                    Case swDocumentTypes_e.swDocASSEMBLY
                        Dim nativeConfiguration As SolidWorksAlias.Configuration = itsDocument.GetConfigurationByName(Me.Configuration.Name)
                        Dim nativeComponent As SolidWorksAlias.Component2 = CType(nativeConfiguration, SolidWorksAlias.IConfiguration).GetRootComponent
                        nativeMaterialValues = New ArrayList(CType(nativeComponent.GetMaterialPropertyValues2(swInConfigurationOpts_e.swThisConfiguration, CType(nativeConfiguration, SolidWorksAlias.IConfiguration).Name), Array))
                End Select
            End If
        Else
            nativeMaterialValues = New ArrayList(CType(nativeFeature.GetMaterialPropertyValues(), Array))
        End If

        If nativeMaterialValues Is Nothing Then
            Return ParameterValue.Empty
        End If

        ' Every native entry is scaled, not only the first three; for example {1, 0.5, 0} becomes
        ' "255,128,0".
        result.EvaluatedValue = DoubleArrayToString(nativeMaterialValues)
        ReadValue = result

    End Function


    ''' <summary>
    ''' Merges the shown string with the current native values, so missing or non-integer fields
    ''' keep their native value, then writes the whole array to the feature, the part or the
    ''' assembly root component.
    ''' </summary>
    Protected Overrides Sub WriteValue(ByVal value As ParameterValue)

        Dim nativeFeature As SolidWorksAlias.Feature = CType(Me.Info.Feature, SolbeLia.SolidWorks.CadSession.Feature).NativeFeature

        If (nativeFeature Is Nothing) Then
            Dim itsDocument As SolidWorksAlias.ModelDoc2 = CType(Me.Info.Feature.Document, SolbeLia.SolidWorks.CadSession.Document).NativeDocument
            ' The fallback values come from the document's MaterialPropertyValues before the
            ' document type is checked.
            Dim nativeValues As New ArrayList(CType(itsDocument.MaterialPropertyValues, Array))
            Dim values() As Double = Me.StringToDoubleArray(CType(value.EvaluatedValue, String), nativeValues)

            Dim nativeDocument As SolidWorksAlias.ModelDoc2 = CType(Me.Info.Feature.Document, SolbeLia.SolidWorks.CadSession.Document).NativeDocument

            If nativeDocument IsNot Nothing Then

                Select Case nativeDocument.GetType()
                    Case swDocumentTypes_e.swDocPART
                        nativeDocument.MaterialPropertyValues = values
                    Case swDocumentTypes_e.swDocASSEMBLY
                        ' As in ReadValue, the assembly path needs Configuration set and writes
                        ' only to that configuration.
                        Dim nativeConfiguration As SolidWorksAlias.Configuration = nativeDocument.GetConfigurationByName(Me.Configuration.Name)
                        Dim nativeComponent As SolidWorksAlias.Component2 = CType(nativeConfiguration, SolidWorksAlias.IConfiguration).GetRootComponent
                        nativeComponent.SetMaterialPropertyValues2(values, swInConfigurationOpts_e.swThisConfiguration, CType(nativeConfiguration, SolidWorksAlias.IConfiguration).Name)
                End Select
            End If

        Else
            Dim nativeValues As New ArrayList(CType(nativeFeature.GetMaterialPropertyValues(), Array))
            Dim values() As Double = Me.StringToDoubleArray(CType(value.EvaluatedValue, String), nativeValues)
            nativeFeature.SetMaterialPropertyValues(values)
        End If

    End Sub

    ''' <summary>
    ''' Returns exactly as many entries as originalValues. Each shown field that parses as an
    ''' integer is divided by 255 and clamped to 0..1; otherwise the original double is kept, and
    ''' extra shown fields are ignored. For example "300,abc" over {0.2, 0.3, 0.4} gives {1, 0.3,
    ''' 0.4}.
    ''' </summary>
    Private Function StringToDoubleArray(ByVal value As String, ByVal originalValues As ArrayList) As Double()
        Dim array As New List(Of Double)
        ' Starts as an empty array, so a Nothing or empty input keeps every original value.
        Dim values() As String = (New List(Of String)).ToArray
        If Not String.IsNullOrEmpty(value) Then
            values = value.Split(","c)
        End If
        Dim originalValueQueue As New Queue(originalValues)

        'Function that takes a string of shown values and a queue of RGB value doubles and loops through, grabs each double in the queue
        'as the original value
        'and checks to see if the shown value can be a value, provided it can, add to the 'new' shown value otherwise use the original
        Dim shownParams As New Queue(Of String)(values)

        While Not originalValueQueue.Count = 0
            Dim valueFromColor As Double = CType(originalValueQueue.Dequeue(), Double)
            Dim shownValue As Integer
            ' The shown field is dequeued even when it fails to parse, so a bad field still uses
            ' up its position and the fields after it stay aligned.
            If shownParams.Count > 0 AndAlso Integer.TryParse(shownParams.Dequeue(), shownValue) Then
                ' Integer divided by Integer with / gives a Double, e.g. 128 / 255 is about 0.502;
                ' a negative field such as -5 clamps to 0.
                valueFromColor = shownValue / maxColorValue
                If valueFromColor > 1 Then
                    valueFromColor = 1
                End If
                If valueFromColor < 0 Then valueFromColor = 0
            End If
            array.Add(valueFromColor)
        End While

        Return array.ToArray
    End Function

    ''' <summary>
    ''' Multiplies each double by 255 and converts to Integer, which rounds to nearest with ties to
    ''' even (127.5 becomes 128). It then joins the results with commas and no trailing comma; an
    ''' empty list gives an empty string.
    ''' </summary>
    Private Function DoubleArrayToString(ByVal list As ArrayList) As String
        Dim numbers As New System.Text.StringBuilder
        Dim temporaryValues As Queue = New Queue(list)
        While (temporaryValues.Count <> 0)
            Dim temporaryValue As Integer = (CType(temporaryValues.Dequeue, Double) * maxColorValue)
            numbers.Append(temporaryValue)
            If Not (temporaryValues.Count = 0) Then
                numbers.Append(",")
            End If
        End While
        DoubleArrayToString = numbers.ToString
    End Function

End Class
End Namespace
