' Writes one text custom property to the active document, to a component's own document, or to a
' cut-list folder. Execute resolves the target from the selection name: an empty name or the
' active document's title means the active model. Any other name gets an "@title" suffix if needed
' and is selected first as a component, then as a sub-weldment folder. Component targets and the
' active model share one write step that picks either the default or a configuration-specific
' property manager. Failures raise the exception types declared below, which carry the selection
' name, property name, value or Add3 result code.
Imports System.Text
Imports System.Windows.Forms
Imports System.Runtime.CompilerServices
Imports SolidWorks.Interop
Imports SolidWorks.Interop.swconst

Namespace SolbeLia.SolidWorks.CadSession
Public Class SetCustomPropertyCommandImplementation
    Inherits ModelingCommandImplementation(Of SolbeLia.Interfaces.Cad.SetCustomPropertyCommand)

    Friend Sub New(info As SolbeLia.Interfaces.Cad.SetCustomPropertyCommand, context As Cad.DocumentContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As Threading.CancellationToken)
        Dim activeModel As SldWorks.ModelDoc2 = GetActiveModel()
        If activeModel Is Nothing Then
            Throw New NoActiveDocumentException
        End If

        Dim selectionName As String = Command.EffectiveSelectionName
        Dim customPropertyName As String = Command.PropertyName
        ' The name is trimmed before the empty check, so a name made only of spaces is rejected.
        customPropertyName = Trim(customPropertyName)

        If String.IsNullOrEmpty(customPropertyName) Then
            Throw New InvalidCustomPropertyNameException("Failed to set custom property: property name is empty.", Command.ObjectName, customPropertyName)
        End If
        Dim document As SldWorks.ModelDoc2
        Dim customPropertyManager As SldWorks.CustomPropertyManager
        ' Len returns 0 for Nothing, so a missing selection name also selects the active model.
        If Len(selectionName) = 0 Or selectionName = System.IO.Path.GetFileNameWithoutExtension(activeModel.GetTitle()) Then
            'use active part/assembly
            document = activeModel
        Else

            ' Example: "Bolt-1" in an assembly titled "Frame.SLDASM" becomes "Bolt-1@Frame".
            If selectionName.IndexOf("@") = -1 Then
                Dim pathName As String = System.IO.Path.GetFileNameWithoutExtension(activeModel.GetTitle())
                selectionName = selectionName & "@" & pathName ' add the document name, not the path name - Let SolidWorks figure it out
            End If
            SelectById(activeModel, selectionName, "COMPONENT")
            Dim selectionManager As SldWorks.SelectionMgr = CType(activeModel.SelectionManager, SldWorks.SelectionMgr)
            ' Reads selection index 1. Nothing means the name did not select a component.
            Dim component As SldWorks.Component2 = CType(selectionManager.GetSelectedObjectsComponent(1), SldWorks.Component2)
            If (component Is Nothing) Then
                'selection may not have been a component, may be feature identifier
                'maybe that selection was a feature
                SelectById(activeModel, selectionName, "SUBWELDFOLDER")
                ' Selection-only mode stops here with the folder selection left in place, without
                ' checking whether the selection succeeded.
                If Command.DoSelectionOnly Then
                    Return
                Else

                    ' The first selected object is taken as a Feature, and its own
                    ' CustomPropertyManager receives the property, replacing any existing value.
                    Dim feature As SldWorks.Feature = CType(selectionManager.GetSelectedObject2(1), SldWorks.Feature)
                    If feature IsNot Nothing Then
                        Dim customInfoAddResult As swCustomInfoAddResult_e = CType(feature.CustomPropertyManager.Add3(customPropertyName, CInt(swCustomInfoType_e.swCustomInfoText), Command.PropertyValue, CInt(swCustomPropertyAddOption_e.swCustomPropertyReplaceValue)), swCustomInfoAddResult_e)
                        ' Any result other than AddedOrChanged is a failure, and the numeric
                        ' result code is kept in the exception.
                        If customInfoAddResult <> swCustomInfoAddResult_e.swCustomInfoAddResult_AddedOrChanged Then
                            Throw New WritingCustomPropertyFailedException("Failed to write custom property to cut-list item.", selectionName, customPropertyName, Command.PropertyValue, CInt(customInfoAddResult))
                        End If
                        ' Marks the active model as modified. This branch returns here and skips
                        ' the document-level write below.
                        activeModel.SetSaveFlag()
                        activeModel.ClearSelection()
                        Return
                    Else
                        Throw New SelectionFailedException("Failed to select component or cut-list item: " & selectionName, selectionName)
                    End If
                End If
            Else ' component selected found 

                If Command.DoSelectionOnly Then
                    Return
                End If

                ' A suppressed component is rejected here. A component whose GetModelDoc returns
                ' Nothing is reported with the same exception type below.
                If component.IsSuppressed Then
                    throw new SelectionIsSuppressedException("Failed to write custom property: selected item is suppressed.", selectionName)
                End If

                ' in SW2005 we have to grab the documnet from the component
                document = CType(component.GetModelDoc(), SldWorks.ModelDoc2)
                If document Is Nothing Then
                    throw new SelectionIsSuppressedException("Failed to write custom property: selected component is suppressed.", selectionName)
                End If
            End If

            ' Ok, now we have the documnet, write the custom properties
        End If

        ' Starts from the manager for an empty configuration name, and replaces it only in the
        ' case checked next.
        customPropertyManager = document.Extension.CustomPropertyManager(String.Empty) 'Default Modele configuration
        ' Drawings always keep the manager chosen above. For other documents, a CW_ConfigSpecific
        ' value of "yes" in any letter case, read for the active configuration, switches the write
        ' to that configuration's manager.
        If document.GetType <> CInt(swDocumentTypes_e.swDocDRAWING) Then
            Dim configuration As SldWorks.Configuration = CType(document.GetActiveConfiguration(), SldWorks.Configuration)
            If UCase(document.CustomInfo2(configuration.Name, "CW_ConfigSpecific")) = "YES" Then
                'for now, only set to config specific property manager if info set in model, otherwise keep things simple
                customPropertyManager = document.Extension.CustomPropertyManager(configuration.Name)
            End If
        End If

        ' The replace option overwrites any existing value of the same name, and the value is
        ' always written as text.
        Dim customPropertyResult As swCustomInfoAddResult_e = CType(customPropertyManager.Add3(customPropertyName, CInt(swCustomInfoType_e.swCustomInfoText), Command.PropertyValue, CInt(swCustomPropertyAddOption_e.swCustomPropertyReplaceValue)), swCustomInfoAddResult_e)
        If customPropertyResult <> swCustomInfoAddResult_e.swCustomInfoAddResult_AddedOrChanged Then
            Throw New WritingCustomPropertyFailedException("Failed to write custom property to document.", selectionName, customPropertyName, Command.PropertyValue, CInt(customPropertyResult))
        End If

        ' The save flag is set on the document that was written, which is the component's own
        ' model for a component. The selection is cleared on the active model, where it was made.
        document.SetSaveFlag()
        activeModel.ClearSelection()
    End Sub
End Class

''' <summary>
''' Carries the property name, the value and the raw swCustomInfoAddResult_e code. Its serialization
''' keys must match between GetObjectData and the protected constructor.
''' </summary>
<Serializable>
Public Class WritingCustomPropertyFailedException
    Inherits SelectionException
    Private _customPropertyName As String
    Private _value As String
    Private _result As Integer

    Public Sub New(message As String, selectionName As String, fieldName As String, fieldValue As String, result As Integer)
        MyBase.New(message, selectionName)
        _customPropertyName = fieldName
        _value = fieldValue
        _result = result
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        _customPropertyName = info.GetString("CustomPropertyName")
        _value = info.GetString("Value")
        _result = info.GetInt32("Result")
    End Sub

    Public ReadOnly Property CustomPropertyName As String
        Get
            Return _customPropertyName
        End Get
    End Property

    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property

    Public ReadOnly Property Result As Integer
        Get
            Return _result
        End Get
    End Property

    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("CustomPropertyName", _customPropertyName)
        info.AddValue("Value", _value)
        info.AddValue("Result", _result)
    End Sub
End Class

''' <summary>
''' Raised for suppressed components and for components whose model document is unavailable; it adds
''' nothing to SelectionException.
''' </summary>
Public Class SelectionIsSuppressedException
    Inherits SelectionException
    Public Sub New(message As String, selectionName As String)
        MyBase.New(message, selectionName)

    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub
End Class

''' <summary>
''' Raised when the property name is empty after trimming, and keeps that trimmed name.
''' </summary>
<Serializable>
Public Class InvalidCustomPropertyNameException
    Inherits SelectionException

    Private _customPropertyName As String

    Public Sub New(message As String, selectionName As String, fieldName As String)
        MyBase.New(message, selectionName)
        _customPropertyName = fieldName
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        _customPropertyName = info.GetString("CustomPropertyName")
    End Sub

    Public ReadOnly Property CustomPropertyName As String
        Get
            Return _customPropertyName
        End Get
    End Property

    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("CustomPropertyName", _customPropertyName)
    End Sub
End Class
End Namespace
