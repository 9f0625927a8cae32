' Exposes a part's material name and its color values as two string parameters of a feature,
' reading and writing them through the SOLIDWORKS API. When the parent feature is one of the
' listed body folder types, the material is read from the first body in the folder and written to
' every body by selecting each in turn. Otherwise the part-level material is used. Color goes
' through the document's MaterialPropertyValues, converted between 0-to-1 doubles and comma-joined
' 0-to-255 integers by the two private helpers. Material writes run with event handlers detached,
' selection tracking off and IsBusy set, all restored afterwards.
Imports SW = SolidWorks.Interop.sldworks
Imports SolbeLia.Interfaces
Imports System.Text

Namespace Online
    Public Class MaterialFeatureHolder
        Inherits OnlineFeatureHolder

#Region "Fields"

        ''' <summary>
        ''' These names are both the parameter names offered and the keys the Select Case blocks
        ''' switch on, so renaming one here changes both.
        ''' </summary>
        Private Const materialParameterName As String = "Material"
        Private Const colorParameterName As String = "Color"
        Private Const materialFeatureName As String = "ObveVikMaterialData"

#End Region

#Region "Constructor"
        Friend Sub New(ByVal key As IFeatureInfo, ByVal parentDocument As DocumentHolder, ByVal parentFeature As FeatureHolder, ByVal feature As SW.Feature)
            MyBase.New(key, parentDocument, parentFeature, feature)
        End Sub
#End Region

#Region "Methods"

        ''' <summary>
        ''' The holder has no child features.
        ''' </summary>
        Public Overrides Function GetFeatures() As FeatureInfoCollection
            Return New FeatureInfoCollection
        End Function

        Public Overrides Function GetParameters() As ParameterInfoCollection
            Dim parameters As New ParameterInfoCollection
            ' Both parameters are built with the same second argument, "Material@" plus this
            ' feature's name, and are typed as strings.
            Dim materialParameterInfo As New ParameterInfo(materialParameterName, "Material@" + Info.Name, ParameterType.String, Nothing, Info, False)
            parameters.Add(materialParameterInfo)
            Dim colorParameterInfo As New ParameterInfo(colorParameterName, "Material@" + Info.Name, ParameterType.String, Nothing, Info, False)
            parameters.Add(colorParameterInfo)
            Return parameters
        End Function

        Public Overrides Function GetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo) As ParameterValue
            Dim returnValue As ParameterValue = ParameterValue.Empty
            ' Only part documents get past this check, so both cases below run for parts alone,
            ' and any other document gets an empty value.
            If ParentDocument.Type <> DocumentType.Part Then
                Return returnValue
            End If

            Dim configurationName As String = String.Empty
            If Not configuration Is Nothing Then
                ' With no configuration, the empty name is passed on to the material calls.
                configurationName = configuration.Name
            End If

            Select Case parameter.Name

                Case materialParameterName

                    ' Get material data from the virtual feature
                    Dim material As String = String.Empty
                    Dim database As String = String.Empty

                    If ParentDocument.Type = DocumentType.Part Then

                        Dim partDocument As SW.PartDoc = CType(CType(ParentDocument, OnlineDocumentHolder).Document, SW.PartDoc)
                        If Not ParentFeature Is Nothing AndAlso ParentFeature.Info.Type = FeatureType.BodyFeature Then
                            Dim parentSWFeature As SW.Feature = CType(partDocument.FeatureByName(ParentFeature.Info.Name), SW.Feature)
                            Dim parentFeatureType As String = parentSWFeature.GetTypeName2

                            Dim parentFeatureTypeAllowed As Boolean = False
                            ' Only these five folder types are read through a body folder; any
                            ' other body feature type leaves the material empty rather than
                            ' falling back to the part-level material.
                            If parentFeatureType = "SolidBodyFolder" Or parentFeatureType = "SurfaceBodyFolder" Or parentFeatureType = "CutListFolder" Or parentFeatureType = "SubWeldFolder" Or parentFeatureType = "SubAtomFolder" Then
                                parentFeatureTypeAllowed = True
                            End If

                            If parentFeatureTypeAllowed Then
                                Dim bodyFolder As SW.BodyFolder = Nothing
                                ' Get the body folder object from the specific feature
                                bodyFolder = CType(parentSWFeature.GetSpecificFeature2, SW.BodyFolder)
                                Dim BodyCount As Long = bodyFolder.GetBodyCount()

                                ' Get the first body in the folder
                                If BodyCount > 0 Then
                                    ' Only the first body is read, so a folder whose bodies have
                                    ' different materials reports the first body's material.
                                    Dim BodyArray As Object() = CType(bodyFolder.GetBodies, Object())
                                    Dim body As SW.Body2 = CType(BodyArray(0), SW.Body2)

                                    ' The database variable is passed by reference and receives
                                    ' the material database name alongside the returned material
                                    ' name.
                                    material = body.GetMaterialPropertyName(configurationName, database)
                                End If
                            End If
                        Else
                            ' Part level material is set
                            material = partDocument.GetMaterialPropertyName2(configurationName, database)
                        End If
                    End If

                    ' Write value to parameter
                    If Not String.IsNullOrEmpty(material) Then
                        ' For database "Db1" and material "Steel" the expression is "Db1|Steel"
                        ' while the evaluated value is just "Steel"; SetParameterValue splits this
                        ' format back apart. An empty material leaves the whole value empty.
                        returnValue.Expression = database + "|" + material
                        returnValue.EvaluatedValue = material
                    End If

                Case colorParameterName

                    If ParentDocument.Type <> DocumentType.Drawing Then
                        ' Every material property value of the document becomes text, so values 1,
                        ' 0 and 0.5 give "255,0,128"; the expression is left as
                        ' ParameterValue.Empty had it.
                        Dim list As New ArrayList(CType(CType(ParentDocument, OnlineDocumentHolder).Document.MaterialPropertyValues, Array))
                        returnValue.EvaluatedValue = DoubleArrayToString(list)
                    End If

            End Select

            Return returnValue
        End Function


        Public Overrides Function SetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo, ByVal newValue As ParameterValue) As Boolean

            ' Without a parent document nothing is written and False is returned; every other path
            ' that completes returns True, whether or not anything changed.
            If ParentDocument Is Nothing Then
                Return False
            End If

            ' The attachment state is captured before handlers are removed, so the Finally block
            ' reattaches them only if they were attached to begin with.
            Dim materialAttached As Boolean = HandlersAttached
            Select Case parameter.Name
                Case materialParameterName
                    ' Get database and material from the expression
                    Dim parameterValue As ParameterValue = GetParameterValue(parameter, configuration)
                    ' If the current value already equals the new one, no API call is made and the
                    ' document is not marked as changed.
                    If parameterValue.Equals(newValue) Then
                        Return True
                    End If

                    Dim sanitizedExpression As String = newValue.Expression
                    If sanitizedExpression Is Nothing Then sanitizedExpression = String.Empty
                    Dim material As String = String.Empty
                    Dim database As String = String.Empty
                    Dim color As String = String.Empty

                    Dim separator As Char = "|"c
                    ' Tokens are taken in the order database, material, color. "Db1|Steel" gives
                    ' database "Db1" and material "Steel", while a bare "Steel" lands in database
                    ' and leaves material empty. An empty expression splits into one empty token,
                    ' so database is empty too.
                    Dim parameterProperties As New Queue(Of String)(sanitizedExpression.Split(separator))

                    If parameterProperties.Count > 0 Then
                        database = parameterProperties.Dequeue
                    End If

                    If parameterProperties.Count > 0 Then
                        material = parameterProperties.Dequeue
                    End If

                    If parameterProperties.Count > 0 Then
                        color = parameterProperties.Dequeue
                    End If

                    Dim configName As String = String.Empty
                    If Not configuration Is Nothing Then
                        configName = configuration.Name
                    End If

                    Dim selectionEnabled As Boolean = False
                    Try

                        ' Material values do not set the SOLIDWORKS dirty bit.
                        Me.IsBusy = True
                        ' Handlers are removed and the selection provider is switched off so that
                        ' the selection changes made in the body loop below are not passed to them
                        ' while the write runs.
                        If materialAttached Then RemoveHandlers()
                        If Not ParentDocument.DataAdapter.SelectionProvider Is Nothing Then
                            selectionEnabled = ParentDocument.DataAdapter.SelectionProvider.IsEnabled
                            ParentDocument.DataAdapter.SelectionProvider.IsEnabled = False
                        End If

                        ' Get body2 attributes from feature
                        Dim partDocument As SW.PartDoc = CType(CType(ParentDocument, OnlineDocumentHolder).Document, SW.PartDoc)
                        If Not ParentFeature Is Nothing AndAlso ParentFeature.Info.Type = FeatureType.BodyFeature Then
                            Dim parentSWFeature As SW.Feature = CType(partDocument.FeatureByName(ParentFeature.Info.Name), SW.Feature)
                            Dim parentFeatureType As String = parentSWFeature.GetTypeName2

                            Dim parentFeatureTypeAllowed As Boolean = False
                            If parentFeatureType = "SolidBodyFolder" Or parentFeatureType = "SurfaceBodyFolder" Or parentFeatureType = "CutListFolder" Or parentFeatureType = "SubWeldFolder" Or parentFeatureType = "SubAtomFolder" Then
                                parentFeatureTypeAllowed = True
                            End If

                            If parentFeatureTypeAllowed Then
                                ' Get the body folder object from the specific feature
                                Dim bodyFolder As SW.BodyFolder = Nothing
                                bodyFolder = CType(parentSWFeature.GetSpecificFeature2, SW.BodyFolder)
                                Dim BodyCount As Long = bodyFolder.GetBodyCount()

                                ' Get the bodies in the folder
                                If BodyCount > 0 Then
                                    Dim BodyArray As Object() = CType(bodyFolder.GetBodies(), Object())

                                    For Each Element As Object In BodyArray
                                        ' (from API) Loop through bodies and set material property
                                        If Not Element Is Nothing Then
                                            Dim body As SW.Body2 = CType(Element, SW.Body2)

                                            ' Following three lines seem to be necessary...
                                            ' Clear selection
                                            CType(partDocument, SW.ModelDoc2).ClearSelection2(True)

                                            ' Select body without callout
                                            CType(partDocument, SW.ModelDoc2).Extension.SelectByID2(body.Name, "SOLIDBODY", 0, 0, 0, False, 0, Nothing, 0)

                                            ' SetMaterialPropertyName2 is called on the part but
                                            ' applies to the body selected just before, which is
                                            ' why each body is cleared and selected first; Nothing
                                            ' entries in the array are skipped.
                                            partDocument.SetMaterialPropertyName2(configName, database, material)
                                        End If
                                    Next

                                    ' The loop leaves the last body selected, so the selection is
                                    ' cleared once more.
                                    CType(partDocument, SW.ModelDoc2).ClearSelection2(True)
                                End If
                            End If

                        Else
                            ' Part level material has been set on SOLIDWORKS
                            partDocument.SetMaterialPropertyName2(configName, database, material)
                        End If

                        If Not ParentDocument Is Nothing Then
                            ' This call is what marks the document as needing a save after the
                            ' material change.
                            CType(ParentDocument, OnlineDocumentHolder).Document.SetSaveFlag()
                        End If
                    Finally
                        ' Restoring runs even when an API call throws, so handlers, the earlier
                        ' selection-provider state and IsBusy are put back on every exit.
                        If materialAttached Then AddHandlers()
                        If Not ParentDocument Is Nothing AndAlso Not ParentDocument.DataAdapter Is Nothing AndAlso Not ParentDocument.DataAdapter.SelectionProvider Is Nothing Then
                            ParentDocument.DataAdapter.SelectionProvider.IsEnabled = selectionEnabled
                        End If
                        Me.IsBusy = False
                    End Try

                Case colorParameterName

                    Try

                        Me.IsBusy = True
                        If ParentDocument.Type <> DocumentType.Drawing Then
                            ' Set document level material
                            If Not String.IsNullOrEmpty(CStr(newValue.EvaluatedValue)) Then
                                Dim document As SW.ModelDoc2 = CType(ParentDocument, OnlineDocumentHolder).Document
                                Dim list As New ArrayList(CType(document.MaterialPropertyValues, Array))
                                ' The current values serve as a template, so positions not given
                                ' in the text keep their present value.
                                Dim rgb As Double() = StringToDoubleArray(CStr(newValue.EvaluatedValue), list)
                                If ParentDocument.Type = DocumentType.Assembly Then
                                    ' For assemblies the values go to the root component of the
                                    ' active configuration and apply only to ParentDocument's
                                    ' active configuration; parts set the document values
                                    ' directly.
                                    Dim rootComponent As SW.Component2 = document.ConfigurationManager.ActiveConfiguration.GetRootComponent3(True)

                                    If Not rootComponent Is Nothing Then
                                        rootComponent.SetMaterialPropertyValues2(rgb, CInt(Global.SolidWorks.Interop.swconst.swInConfigurationOpts_e.swThisConfiguration), ParentDocument.ActiveConfiguration)
                                    End If
                                Else
                                    CType(document, SW.ModelDoc2).MaterialPropertyValues = rgb
                                End If
                            End If
                        End If
                    Finally
                        Me.IsBusy = False
                    End Try

            End Select

            Return True

        End Function

        ''' <summary>
        ''' Returns exactly as many values as originalValues holds, position by position. An integer
        ''' token is divided by 255 and clamped to 0 to 1, so "128" gives about 0.502 and "300"
        ''' gives 1. A token that is not an integer, such as "0.5" or "abc", and any position past
        ''' the last token keep the original value.
        ''' </summary>
        Private Function StringToDoubleArray(ByVal value As String, ByVal originalValues As ArrayList) As Double()
            Dim destinationValues As New List(Of Double)
            ' Starting from an empty array lets an empty or Nothing text keep all original values.
            Dim components As String() = New List(Of String)().ToArray
            If Not String.IsNullOrEmpty(value) Then
                Dim separator() As Char = {","c}
                components = value.Split(separator)
            End If

            Dim valuesQueue As New Queue(originalValues)
            Dim stringValues As New Queue(Of String)(components)

            While valuesQueue.Count <> 0
                Dim value1 As Double = CDbl(valuesQueue.Dequeue)
                If stringValues.Count > 0 Then
                    Dim stringValue As String = stringValues.Dequeue
                    ' value will either be double format between 0 and 1 or an integer between 0 and 255.
                    Dim colorIndex As Integer
                    If Integer.TryParse(stringValue, colorIndex) Then
                        value1 = colorIndex / 255
                        If value1 > 1 Then value1 = 1
                        If value1 < 0 Then value1 = 0
                    End If
                End If

                destinationValues.Add(value1)
            End While
            Return destinationValues.ToArray
        End Function

        Private Function DoubleArrayToString(ByVal list As ArrayList) As String
            Dim sb As New StringBuilder
            Dim valuesQueue As New Queue(list)

            While valuesQueue.Count <> 0
                Dim value As Double = CDbl(valuesQueue.Dequeue)
                ' CInt rounds halves to the even integer, so 0.5 times 255, which is 127.5,
                ' becomes 128; reading it back through StringToDoubleArray gives 128/255, not
                ' exactly 0.5.
                Dim colorIndex As Integer = CInt(value * 255)
                sb.Append(colorIndex)
                If valuesQueue.Count > 0 Then sb.Append(",")
            End While

            Return sb.ToString

        End Function

#End Region

    End Class
End Namespace
