' Exposes a CAD object's custom properties as parameters. When the object has no parent feature it
' uses the document's own properties; otherwise it uses the properties held by that parent
' feature. GetParameters lists the property names, and CreateParameter turns each listed name into
' a CustomProperty that reads and writes its own value. GetPropMgr fetches each configuration's
' property manager once and keeps it until Dispose. GetCachedValue loads all values of a
' configuration in one call, and SetCachedValue keeps that snapshot in step with writes.
Imports System.Collections.Generic
Imports SWLib = SolidWorks.Interop.sldworks
Imports casLib = SolbeLia.Interfaces.Cad
Imports CadLib = SolbeLia.Cad
Namespace SolbeLia.SolidWorks.CadSession
Public Class CustomProperties
    Inherits Feature

    ''' <summary>
    ''' Property values per configuration name, filled lazily by GetCachedValue. Configuration names
    ''' match regardless of case, and each inner dictionary also ignores case for property names.
    ''' </summary>
    Private _cachedValues As Dictionary(Of String, Dictionary(Of String, String)) = New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.CurrentCultureIgnoreCase)
    ''' <summary>
    ''' Managers keyed by configuration name with the default, case-sensitive comparer, so "Default"
    ''' and "default" get separate entries.
    ''' </summary>
    Private _propMgrs As New Dictionary(Of String, SWLib.CustomPropertyManager)

    Friend Sub New(parent As Document, feature As SWLib.Feature)
        MyBase.New(parent, feature)
    End Sub

    Friend Sub New(parent As Feature, feature As SWLib.Feature)
        MyBase.New(parent, feature)
    End Sub

    Public Overrides Function GetParameters() As IDictionary(Of String, casLib.IParameterInfo)

        'there is a performance improvement when reading from model, rather than part.

        Dim info As New Interfaces.Cad.ParameterInfoDictionary(Me)
        ' Adds each name once; a name already in the dictionary is skipped, and a null array from
        ' GetNames adds nothing.
        Dim addNames As Action(Of Array) =
            Sub(rawNames As Array)
                If rawNames IsNot Nothing Then
                    For Each pname As String In rawNames
                        If Not info.ContainsKey(pname) Then
                            info.Add(CreateParameterInfo(pname))
                        End If
                    Next
                End If
            End Sub

        Dim propMgr As SWLib.CustomPropertyManager = Nothing
        ' Without a parent feature the manager is requested with an empty configuration name, so
        ' the names come from the document-wide list rather than from one configuration's list.
        If ParentFeature Is Nothing Then
            propMgr = CType(CType(Me.Document, Document).NativeDocument, SWLib.IModelDoc2).Extension.CustomPropertyManager(String.Empty)
            addNames.Invoke(CType(propMgr.GetNames(), Array))
        Else
            propMgr = CType(ParentFeature, Feature).NativeFeature.CustomPropertyManager
            addNames.Invoke(CType(propMgr.GetNames(), Array))
        End If

        ' Wrapped read-only so callers cannot add names here; new properties are created by
        ' writing through a parameter instead, which AllowsNewParameters permits.
        Return New SolbeLia.Library.ReadOnlyDictionary(Of String, casLib.IParameterInfo)(info)

    End Function


    Friend Function GetCachedValue(configurationName As String, propertyName As String) As String
        ' The first request for a configuration reads all its values in one GetAll3 pass. Later
        ' requests are served from memory, changed only by SetCachedValue.
        If Not _cachedValues.ContainsKey(configurationName) Then
            Dim cpm As SWLib.CustomPropertyManager = CType(CType(Me.Document, Document).NativeDocument, SWLib.IModelDoc2).Extension.CustomPropertyManager(configurationName)
            _cachedValues.Add(configurationName, GetCustomPropertyValues(cpm))
        End If

        Dim properties As Dictionary(Of String, String) = _cachedValues(configurationName)
        ' A property missing from the snapshot yields Nothing rather than an exception.
        If Not properties.ContainsKey(propertyName) Then Return Nothing
        Return properties(propertyName)
    End Function

    Friend Sub SetCachedValue(configurationName As String, propertyName As String, value As String)
        If _cachedValues IsNot Nothing Then
            ' A configuration never read through GetCachedValue is not created here. A write
            ' before any read therefore leaves the cache untouched, and the next read loads fresh
            ' values.
            If _cachedValues.ContainsKey(configurationName) Then
                _cachedValues(configurationName)(propertyName) = value
            End If
        End If
    End Sub

    Private Function GetCustomPropertyValues(cpm As SWLib.CustomPropertyManager) As Dictionary(Of String, String)

        Dim dict As New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        Dim NameArr As Object = Nothing
        Dim TypeArr As Object = Nothing
        Dim ValArr As Object = Nothing
        Dim ResolvedValArr As Object = Nothing
        Dim WasResolvedArr As Object = Nothing

        ' GetAll3 returns the property count; zero or less leaves the dictionary empty.
        If cpm.GetAll3(NameArr, TypeArr, ValArr, ResolvedValArr, WasResolvedArr) > 0 Then

            ' Names and values go into two stacks and are popped together, so the i-th name stays
            ' paired with the i-th raw value even though the order is reversed. Values that are
            ' not strings become Nothing through TryCast.
            Dim names As New Stack(Of String)(CType(NameArr, Array).Cast(Of String)())
            Dim values As New Stack(Of Object)(CType(ValArr, Array).Cast(Of Object)())
            While names.Count <> 0
                dict.Add(names.Pop, TryCast(values.Pop, String))
            End While

        End If

        Return dict
    End Function

    Public Overrides Function CreateParameterInfo(name As String) As casLib.IParameterInfo
        Return New CadLib.ParameterInfo(Me, casLib.ParameterType.CustomProperty, name)
    End Function

    Public Overrides Function CreateParameter(parameterInfo As casLib.IParameterInfo, configuration As casLib.IConfiguration) As casLib.IParameter
        Return New CustomProperty(parameterInfo, configuration)
    End Function

    Public Overrides ReadOnly Property AllowsNewParameters As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Properties"
    Public Overrides ReadOnly Property Type As Interfaces.Cad.FeatureType
        Get
            Return Interfaces.Cad.FeatureType.CustomProperties
        End Get
    End Property
#End Region

#Region "Public Classes"
    Public Structure CustomPropertyValue
        Dim Expression As String
        Dim EvaluatedValue As String
    End Structure
#End Region

    Friend Function GetPropMgr(configurationName As String) As SWLib.CustomPropertyManager

        ' Example: the first call with "Default" asks the document for a manager and stores it;
        ' every later call with "Default" returns that same object.
        If Not _propMgrs.ContainsKey(configurationName) Then
            Dim propMgr As SWLib.CustomPropertyManager = CType(CType(Me.Document, Document).NativeDocument, SWLib.IModelDoc2).Extension.CustomPropertyManager(configurationName)
            _propMgrs(configurationName) = propMgr
            Return propMgr
        Else
            Return _propMgrs(configurationName)

        End If
    End Function


    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Dropping the cached managers releases this object's references to them before the base
        ' class disposes the feature.
        _propMgrs.Clear()
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
