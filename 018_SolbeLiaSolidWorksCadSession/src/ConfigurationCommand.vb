' Changes which configuration a model or one of its components shows, driven by a
' ConfigurationCommand. Execute finds the target document through GetActiveModel and normalises
' the selection name with VerifyComponentSuffix. It then either switches the document's own
' configuration, or selects the named component or drawing view and changes its referenced
' configuration. When a change fails, ChangingConfigurationFailedException carries both the
' selection name and the configuration name, and keeps the configuration name across
' serialization.
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Windows.Forms
Imports SolidWorks.Interop
Imports SolidWorks.Interop.swconst

Namespace SolbeLia.SolidWorks.CadSession

Public Class ConfigurationCommandImplementation
    Inherits ModelingCommandImplementation(Of SolbeLia.Interfaces.Cad.ConfigurationCommand)

    Friend Sub New(info As SolbeLia.Interfaces.Cad.ConfigurationCommand, context As Cad.DocumentContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Appends "@" and the document's file name without extension, unless the name already contains
    ''' "@" or appears anywhere in the document's path (case-insensitive). Example: "Bolt-1" in
    ''' C:\Models\Frame.SLDASM becomes "Bolt-1@Frame". "Frame" stays "Frame" because the path
    ''' contains it.
    ''' </summary>
    Private Shared Function VerifyComponentSuffix(document As SldWorks.ModelDoc2, componentName As String) As String
        Dim sb As New StringBuilder
        sb.Append(componentName)
        If document.GetPathName.IndexOf(componentName, StringComparison.InvariantCultureIgnoreCase) = -1 AndAlso componentName.IndexOf(CType("@", Char)) = -1 Then
            sb.Append("@"c)
            sb.Append(System.IO.Path.GetFileNameWithoutExtension(document.GetPathName))
        End If
        Return sb.ToString()
    End Function

    Public Overrides Sub Execute(token As Threading.CancellationToken)
        Dim document As SldWorks.ModelDoc2 = GetActiveModel()
        If document Is Nothing Then
            Throw New NoActiveDocumentException
        End If
        ' An empty selection name falls back to the document title. That title normally appears in
        ' the path, so it passes through VerifyComponentSuffix unchanged and leads to the
        ' main-document branch.
        Dim selectionName As String = Command.EffectiveSelectionName
        If String.IsNullOrEmpty(selectionName) Then
            selectionName = System.IO.Path.GetFileNameWithoutExtension(document.GetTitle)
        End If
        selectionName = VerifyComponentSuffix(document, selectionName)
        ' Checked before any model change, so an empty configuration name fails without touching
        ' the document.
        Dim configurationName As String = Command.ConfigurationName
        If String.IsNullOrEmpty(configurationName) Then
            Throw New InvalidOperationException("Configuration name is not specified.")
        End If
        ' When the selection names the document itself, its own configuration is switched. Any
        ' other name is treated as a component, and then as a drawing view.
        If System.IO.Path.GetFileNameWithoutExtension(selectionName) = System.IO.Path.GetFileNameWithoutExtension(document.GetTitle) Then
            ' ShowConfiguration2 is skipped when the requested configuration is already active,
            ' compared case-insensitively.
            If Not String.Equals(document.ConfigurationManager.ActiveConfiguration.Name, configurationName, StringComparison.InvariantCultureIgnoreCase) Then
                If Not document.ShowConfiguration2(configurationName) Then
                    Throw New ChangingConfigurationFailedException("Changing configuration of main assembly failed.", selectionName, configurationName)
                End If
            End If
        Else

            ' The selection manager is read once and reused after each SelectById, because both
            ' later lookups read selection index 1.
            Dim selectionManager As SldWorks.SelectionMgr = CType(document.SelectionManager, SldWorks.SelectionMgr)
            ' The Boolean result is ignored here. Success is judged by what the selection manager
            ' returns afterwards.
            ModelingCommandImplementation(Of Interfaces.Cad.ConfigurationCommand).SelectById(document, selectionName, "COMPONENT")
            Try

                ' Nothing here means the name did not select a component, so a drawing view of the
                ' same name is selected next.
                Dim component As SldWorks.Component2 = TryCast(selectionManager.GetSelectedObjectsComponent(1), SldWorks.Component2)
                If component Is Nothing Then
                    ModelingCommandImplementation(Of Interfaces.Cad.ConfigurationCommand).SelectById(document, selectionName, "DRAWINGVIEW")
                    ' Selection-only mode stops once the selection is made, and the Finally block
                    ' leaves it in place.
                    If Command.DoSelectionOnly Then
                        Return
                    End If
                    ' If the selected object is not a View, the method ends without a change or an
                    ' error, and the selection is still cleared in Finally.
                    Dim drawingView As SldWorks.View = TryCast(selectionManager.GetSelectedObject6(1, -1), SldWorks.View)
                    If drawingView IsNot Nothing Then
                        drawingView.ReferencedConfiguration = Command.ConfigurationName
                        Return
                    End If
                Else
                    If Command.DoSelectionOnly Then
                        Return
                    End If

                    ' Changes are made only when the referenced configuration differs.
                    ' CompConfigProperties4 is then given the suppression, solving, visibility and
                    ' BOM-exclusion values read just below, so those settings are passed back as
                    ' they were.
                    If Not String.Equals(component.ReferencedConfiguration, configurationName, StringComparison.InvariantCultureIgnoreCase) Then
                        Dim suppression As swComponentSuppressionState_e = CType(component.GetSuppression(), swComponentSuppressionState_e)
                        Dim solving As swComponentSolvingOption_e = CType(component.Solving, swComponentSolvingOption_e)
                        If solving < 0 Then
                            solving = swComponentSolvingOption_e.swComponentRigidSolving
                        End If 'for some reason Geometry-Server returns -1 here 
                        ' Converts the integer visibility state into the Boolean that
                        ' CompConfigProperties4 takes.
                        Dim visible As Boolean = component.Visible = CInt(swComponentVisibilityState_e.swComponentVisible)
                        Dim excludeFromBom As Boolean = component.ExcludeFromBOM
                        ' The reference string is saved before CompConfigProperties4 and written
                        ' back after it succeeds, so the component keeps it across the
                        ' configuration change.
                        Dim reference As String = component.ComponentReference
                        '#COMPAT@CW_NO_EXEC ObveVik.Activities.Cad.SwComponentConfigPropertiesActivity
                        If CType(document, SldWorks.AssemblyDoc).CompConfigProperties4(CInt(suppression), CInt(solving), visible, True, configurationName, excludeFromBom) Then
                            'restore saved reference
                            component.ComponentReference = reference
                        Else
                            Throw New ChangingConfigurationFailedException("Failed to change configuration of " & selectionName & " to " & configurationName, selectionName, configurationName)
                        End If
                    End If
                End If
            Finally
                ' Runs on every exit, including the early returns and exceptions. Selection-only
                ' mode keeps the selection it made.
                If Not Command.DoSelectionOnly Then
                    document.ClearSelection()
                End If
            End Try
        End If
    End Sub

End Class

''' <summary>
''' Adds the requested configuration name to the selection name held by SelectionException.
''' GetObjectData and the serialization constructor must use the same "ConfigurationName" key.
''' </summary>
<Serializable>
Public Class ChangingConfigurationFailedException
    Inherits SelectionException

    Private _configurationName As String

    Public Sub New(message As String, selectionName As String, configurationName As String)
        MyBase.New(message, selectionName)
        _configurationName = configurationName
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        _configurationName = info.GetString("ConfigurationName")
    End Sub

    Public ReadOnly Property ConfigurationName As String
        Get
            Return _configurationName
        End Get
    End Property

    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("ConfigurationName", _configurationName)
    End Sub
End Class

End Namespace
