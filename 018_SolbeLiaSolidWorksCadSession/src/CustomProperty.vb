' Reads and writes one custom property value for a given configuration, either on the document or
' on the parent feature that the owning CustomProperties object points at. The constructor strips
' an optional bracketed type suffix from the parameter name and uses the stripped name for all
' native lookups. The suffix only picks the type given when a property is first added. ReadValue
' returns the property's expression and evaluated value. WriteValue updates the owner's cache,
' then sets, adds or deletes the native property, depending on whether it exists and whether the
' new expression is empty.
Imports SWLib = SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports casLib = SolbeLia.Interfaces.Cad
Imports CadLib = SolbeLia.Cad
Namespace SolbeLia.SolidWorks.CadSession
Public Class CustomProperty
    Inherits CadLib.Parameter
    ''' <summary>
    ''' Prefix removed from the start of an evaluated value before it is returned.
    ''' </summary>
    Private Const _fromParent As String = "fromparent+"
    Private _parameterName As String
    ''' <summary>
    ''' Type code passed only when WriteValue adds a property that does not exist yet; existing
    ''' properties keep their type.
    ''' </summary>
    Private _parameterType As Integer
    Private _useNewerApi As Boolean = False
    ''' <summary>
    ''' True only while WriteValue runs; the Finally block resets it on every exit.
    ''' </summary>
    Private _isSettingParameterValue As Boolean = False

    Friend Sub New(info As casLib.IParameterInfo, configuration As casLib.IConfiguration)
        MyBase.New(info, configuration)


        _parameterName = Me.Info.Name
        _parameterType = swCustomInfoType_e.swCustomInfoText 'text; alternatives 3 = number, 5 = double, 11 = yes/no, 64 = date, 105 = equation

        'handle the case where the user has specified a custom property type in their name - which is the only way to modify the property type
        'after the property has been created.  For example, if the property already exists of type "text" (30)
        'we cannot modify it, we can only delete it and then add a new property with the same name - it might be type 64 (date).
        'so we parse the name here to find out what they really want, and add that to the parameter.
        If _parameterName.Contains("[") Then
            ' Example: "Weight[number]" has pos 6, so keyString is Substring(7, 14 - 6 - 2) =
            ' "number" and the stored name becomes "Weight". The last character is always dropped
            ' as the closing bracket. A keyword not listed below keeps the text type but still
            ' loses the suffix.
            Dim pos As Integer = _parameterName.IndexOf("[")
            Dim keyString As String = _parameterName.Substring(pos + 1, _parameterName.Length - pos - 2)
            _parameterName = _parameterName.Substring(0, pos)
            ' Matching ignores case because the key is lowered first.
            Select Case keyString.ToLower()
                Case "text"
                    _parameterType = swCustomInfoType_e.swCustomInfoText
                Case "number"
                    _parameterType = swCustomInfoType_e.swCustomInfoNumber
                Case "date"
                    _parameterType = swCustomInfoType_e.swCustomInfoDate
                Case "yesno"
                    _parameterType = swCustomInfoType_e.swCustomInfoYesOrNo
                Case "double"
                    _parameterType = swCustomInfoType_e.swCustomInfoDouble
                Case "equation"
                    _parameterType = 105
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Both the document-level path and the parent-feature path look the property up by the
    ''' stripped name.
    ''' </summary>
    Protected Overrides Function ReadValue() As Interfaces.Cad.ParameterValue
        Dim propertyName As String = Info.Name
        Dim fileName As String = Info.Feature.Document.FileName
        Dim context As casLib.IDocumentContext = Info.Feature.Document.Context
        Dim result As casLib.ParameterValue = casLib.ParameterValue.Empty
        Dim propMgr As SWLib.CustomPropertyManager
        Dim configname As String = String.Empty
        Dim linkValueOut As String = String.Empty
        Dim evaluatedValueOut As String = Nothing
        ' With no configuration the empty name is used, which GetPropMgr caches like any other
        ' key.
        If Me.Configuration IsNot Nothing Then configname = Me.Configuration.Name
        If Info.Feature.ParentFeature Is Nothing Then
            ' Document-level managers come from the owner's per-configuration cache, so repeated
            ' reads do not fetch a new manager.
            propMgr = CType(Info.Feature, CustomProperties).GetPropMgr(configname)
            Dim wasResolved As Boolean
            Dim isLinked As Boolean
            If propMgr IsNot Nothing Then
                ' context.ReadCachedValues is passed straight to Get6 as its cache flag. A
                ' NotPresent result forces the evaluated value to Nothing, so callers can tell a
                ' missing property from an empty one.
                If propMgr.Get6(_parameterName, context.ReadCachedValues, linkValueOut, evaluatedValueOut, wasResolved, isLinked) = swCustomInfoGetResult_e.swCustomInfoGetResult_NotPresent Then
                    evaluatedValueOut = Nothing
                End If
            End If
        Else
            propMgr = CType(Info.Feature.ParentFeature, Feature).NativeFeature.CustomPropertyManager
            Dim wasResolved As Boolean
            Dim isLinked As Boolean
            If propMgr IsNot Nothing Then
                ' On the parent-feature path the Get6 result code is not checked; the out values
                ' stay as Get6 leaves them.
                propMgr.Get6(_parameterName, context.ReadCachedValues, linkValueOut, evaluatedValueOut, wasResolved, isLinked)
            End If
        End If

        If evaluatedValueOut IsNot Nothing Then
            ' Example: "fromparent+Steel" is returned as "Steel".
            If evaluatedValueOut.StartsWith(_fromParent) Then evaluatedValueOut = evaluatedValueOut.Substring(_fromParent.Length)
        End If
        ' The result's Expression is never Nothing; a missing link value becomes the empty string.
        If linkValueOut Is Nothing Then linkValueOut = String.Empty
        result.EvaluatedValue = evaluatedValueOut
        result.Expression = linkValueOut
        Return result

    End Function

    Protected Overrides Sub WriteValue(value As Interfaces.Cad.ParameterValue)
        Try

            Dim name As String
            _isSettingParameterValue = True
            Dim propMgr As SWLib.CustomPropertyManager = Nothing

            name = _parameterName
            Dim configName As String = String.Empty
            If Me.Configuration IsNot Nothing Then
                configName = Me.Configuration.Name
            End If
            ' The cache is updated before the native write and keyed by the full Info.Name. A
            ' later GetCachedValue for this configuration therefore returns the new evaluated
            ' value even if a native call below fails.
            CType(Info.Feature, CustomProperties).SetCachedValue(configName, Info.Name, TryCast(value.EvaluatedValue, String))

            Dim existingPropertyFound As Boolean
            Dim propertyNames As Array
            If Info.Feature.ParentFeature Is Nothing Then
                propMgr = CType(CType(Info.Feature.Document, Document).NativeDocument, SWLib.IModelDoc2).Extension.CustomPropertyManager(configName)
                ' No manager means either the configuration is missing or the document is in a bad
                ' state; the configuration name list decides which exception is thrown.
                If propMgr Is Nothing Then


                    Dim doc As SWLib.ModelDoc2 = CType(Info.Feature.Document, Document).NativeDocument
                    If CType(doc.GetConfigurationNames(), String()).Contains(configName) Then
                        Throw New casLib.InvalidStateException(String.Format("Document is  in invalid state: no CustomPropertyManager for configuration {0}.", configName))
                    Else
                        Throw New InvalidOperationException(String.Format("Configuration {0} does not exist in document {1}.", configName, doc.GetTitle()))
                    End If
                End If
            Else
                propMgr = CType(Info.Feature.ParentFeature, Feature).NativeFeature.CustomPropertyManager
            End If
            existingPropertyFound = False
            propertyNames = CType(propMgr.GetNames(), Array)
            If propertyNames IsNot Nothing Then
                ' Names are compared without regard to case, and the spelling already stored in
                ' the document is reused, so Set and Delete address the exact native name.
                Dim matchingPropertyNames = From o As Object In New ArrayList(propertyNames)
                                            Where CStr(o).Equals(name, StringComparison.CurrentCultureIgnoreCase)
                                            Select CStr(o)
                If matchingPropertyNames.Count > 0 Then
                    name = matchingPropertyNames(0)
                    existingPropertyFound = True
                End If
            End If

            If existingPropertyFound Then
                'whether or not we're trying to clear the existing custom property, or to set the value of a custom property that
                'exists but isn't typed yet, we use Set to modify it.  If we're trying to clear the value, then we want to delete
                'it instead.
                If String.IsNullOrEmpty(value.Expression) Then
                    If propMgr.Delete(name) = 0 Then
                        System.Diagnostics.Trace.TraceError(String.Format("Failed to delete custom property {0}", name), MyBase.GetType().Name)
                    Else
                        Info.Feature.Document.SetSaveFlag()
                    End If
                ElseIf _useNewerApi Then
                    ' Delete-and-add replaces the property, and the text type is passed here
                    ' rather than the type parsed from the name.
                    If propMgr.Add3(name, swCustomInfoType_e.swCustomInfoText, value.Expression, swCustomPropertyAddOption_e.swCustomPropertyDeleteAndAdd) <> 1 Then
                        System.Diagnostics.Trace.TraceError(String.Format("Failed to add custom property {0}", name), MyBase.GetType().Name)
                    Else
                        Info.Feature.Document.SetSaveFlag()
                    End If
                Else
                    ' Set returns 0 on success. It changes only the value and leaves the
                    ' property's existing type in place.
                    If propMgr.Set(name, value.Expression) <> 0 Then
                        System.Diagnostics.Trace.TraceError(String.Format("Failed to modify custom property {0}", name), MyBase.GetType().Name)
                    Else
                        Info.Feature.Document.SetSaveFlag()
                    End If
                End If
            Else
                ' An empty expression creates no property, and the Finally block still runs.
                If String.IsNullOrEmpty(value.Expression) Then Return
                If _useNewerApi Then
                    If propMgr.Add3(name, _parameterType, value.Expression, swCustomPropertyAddOption_e.swCustomPropertyDeleteAndAdd) <> 1 Then
                        System.Diagnostics.Trace.TraceError(String.Format("Failed to add custom property {0}", name), MyBase.GetType().Name)
                    End If
                Else
                    ' A new property gets the type parsed from the name suffix, or text by
                    ' default. Any result other than 1 is logged.
                    If propMgr.Add2(name, _parameterType, value.Expression) <> 1 Then
                        System.Diagnostics.Trace.TraceError(String.Format("Failed to add custom property {0}", name), MyBase.GetType().Name)
                    End If
                End If
            End If
        Finally
            ' Marks the document as changed on every exit, including the early return and
            ' exceptions; the successful branches above also set it.
            Info.Feature.Document.SetSaveFlag()
            _isSettingParameterValue = False
        End Try

    End Sub
End Class
End Namespace
