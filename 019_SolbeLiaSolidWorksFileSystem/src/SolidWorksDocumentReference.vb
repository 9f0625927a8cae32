' Holds a snapshot of one component reference, built either from a native Document Manager
' component or from a file path and configuration name. All values are copied in the constructor,
' and the overrides just return them. Friend setters let the reading code add the part number, BOM
' quantity, display state and mass properties later. SetPartNumber alone does not change Key;
' UpdateKey must be called afterwards. The classification bitmask is derived from the file type
' and can then be adjusted by UpdateClassificationBitmask.
Imports System.IO
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad

Public Class SolidWorksDocumentReference
    Inherits Cad.DocumentReference

#Region " Fields "

    ''' <summary>
    ''' Stays Nothing when the path-based constructor is used, and is cleared by Dispose.
    ''' </summary>
    Private _nativeComponent As Global.SolidWorks.Interop.swdocumentmgr.SwDMComponent11
    Private _excludeFromBom As Boolean
    Private _isSuppressed As Boolean
    Private _name As String
    Private _referencedConfiguration As String
    Private _path As String
    Private _isVirtual As Boolean
    Private _isEnvelope As Boolean
    Private _componentReference As String
    Private _partNumber As String
    Private _bomQuantityPropertyName As String
    Private _bomQuantity As Double
    Private _hasBomQuantity As Boolean
    ''' <summary>
    ''' Has the form "name@file", where name is the configuration name, or the part number after
    ''' UpdateKey.
    ''' </summary>
    Private _modelKey As String
    Private _classificationBitmask As ClassificationBitmask
    ''' <summary>
    ''' Nullable; HasValue is false until SetComponentDisplayState is called.
    ''' </summary>
    Private _componentDisplayState As ComponentDisplayState?
    Private _massProperties As IMassProperties

#End Region

#Region " Construction "

    Friend Sub New(fullPath As String, configurationName As String, massProperties As IMassProperties)
        _name = Path.GetFileNameWithoutExtension(fullPath)
        _excludeFromBom = False
        _isSuppressed = False
        _referencedConfiguration = configurationName
        _path = fullPath
        _isVirtual = False
        _isEnvelope = False
        _componentReference = String.Empty
        _classificationBitmask = GetClassificationBitmask(_path)
        _modelKey = $"{_referencedConfiguration}@{Path.GetFileName(_path)}"
        _massProperties = massProperties
    End Sub

    ''' <summary>
    ''' resolvePath maps the component's stored PathName to the path kept here, and that path drives
    ''' both the classification and the key.
    ''' </summary>
    Friend Sub New(nativeComponent As Global.SolidWorks.Interop.swdocumentmgr.SwDMComponent11, resolvePath As Func(Of String, String))
        _nativeComponent = nativeComponent
        _name = _nativeComponent.Name2
        ' Only the text after the last "/" is kept, so "Sub-1/Bolt-2" becomes "Bolt-2"; a slash at
        ' index 0 is left in place.
        Dim lastSlash = _name.LastIndexOf("/"c)
        If lastSlash > 0 Then
            _name = _name.Substring(lastSlash + 1)
        End If
        Dim excludeResult As Global.SolidWorks.Interop.swdocumentmgr.swDmExcludeFromBOMResult = _nativeComponent.ExcludeFromBOM
        ' Only swDmExcludeFromBOM_TRUE counts as excluded; every other result gives False.
        _excludeFromBom = excludeResult = Global.SolidWorks.Interop.swdocumentmgr.swDmExcludeFromBOMResult.swDmExcludeFromBOM_TRUE
        _isSuppressed = _nativeComponent.IsSuppressed()
        _referencedConfiguration = _nativeComponent.ConfigurationName
        _path = resolvePath(_nativeComponent.PathName)
        _isVirtual = _nativeComponent.IsVirtual
        _isEnvelope = _nativeComponent.IsEnvelope()
        _componentReference = _nativeComponent.ComponentReference
        _classificationBitmask = GetClassificationBitmask(_path)
        _modelKey = $"{Me._referencedConfiguration}@{Path.GetFileName(Me._path)}"
        _modelKey = _modelKey.Replace("_temp_", "")
    End Sub

#End Region

#Region " Public "

    Friend ReadOnly Property Component As Global.SolidWorks.Interop.swdocumentmgr.SwDMComponent11
        Get
            Return _nativeComponent
        End Get
    End Property

    Public Overrides ReadOnly Property ExcludeFromBom As Boolean
        Get
            Return _excludeFromBom
        End Get
    End Property

    Public Overrides ReadOnly Property IsSuppressed As Boolean
        Get
            Return _isSuppressed
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public Overrides ReadOnly Property ReferencedConfigurationName As String
        Get
            Return _referencedConfiguration
        End Get
    End Property

    Public Overrides ReadOnly Property ReferencedDocumentPath As String
        Get
            Return _path
        End Get
    End Property

    Public Overrides ReadOnly Property IsVirtual As Boolean
        Get
            Return _isVirtual
        End Get
    End Property

    Public Overrides ReadOnly Property IsEnvelope As Boolean
        Get
            Return _isEnvelope
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentReference As String
        Get
            Return _componentReference
        End Get
    End Property

    Public Overrides ReadOnly Property PartNumber As String
        Get
            Return _partNumber
        End Get
    End Property

    ''' <summary>
    ''' The flag is stored apart from the value, so BomQuantity returns whatever value was passed
    ''' even when HasBomQuantity is False.
    ''' </summary>
    Friend Sub SetBomQuantity(hasValue As Boolean, value As Double, propertyName As String)
        Me._bomQuantity = value
        Me._hasBomQuantity = hasValue
        Me._bomQuantityPropertyName = propertyName
    End Sub

    Public Overrides ReadOnly Property BomQuantityPropertyName As String
        Get
            Return Me._bomQuantityPropertyName
        End Get
    End Property

    Public Overrides ReadOnly Property BomQuantity As Double
        Get
            Return Me._bomQuantity
        End Get
    End Property

    Public Overrides ReadOnly Property HasBomQuantity As Boolean
        Get
            Return Me._hasBomQuantity
        End Get
    End Property

    Public Overrides ReadOnly Property Key As String
        Get
            Return _modelKey
        End Get
    End Property

    Public Overrides ReadOnly Property ClassificationBitmask As ClassificationBitmask
        Get
            Return _classificationBitmask
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentDisplayState As ComponentDisplayState?
        Get
            Return _componentDisplayState
        End Get
    End Property

    Friend Sub SetComponentDisplayState(value As ComponentDisplayState)
        _componentDisplayState = value
    End Sub

    Friend Sub SetPartNumber(value As String)
        Me._partNumber = value
    End Sub

    Friend Sub UpdateKey()
        If String.IsNullOrEmpty(_partNumber) Then
            Me._modelKey = $"{Me._referencedConfiguration}@{Path.GetFileName(Me._path)}"
        Else
            Me._modelKey = $"{Me._partNumber}@{Path.GetFileName(Me._path)}"
        End If
        Me._modelKey = Me._modelKey.Replace("_temp_", "")
    End Sub

    ''' <summary>
    ''' Weldment wins over sheet metal. Xor toggles RegularPart rather than clearing it. A part
    ''' bitmask loses it, but one without it, such as an assembly, gains it, and a second call
    ''' restores it. Call this once per reference.
    ''' </summary>
    Public Sub UpdateClassificationBitmask(isWeldment As Boolean, isSheetMetal As Boolean)
        Dim value As ClassificationBitmask = Me._classificationBitmask

        If isWeldment Then
            value = value Or ClassificationBitmask.WeldmentPart
            value = value Xor ClassificationBitmask.RegularPart
        ElseIf isSheetMetal Then
            value = value Or ClassificationBitmask.SheetMetalPart
            value = value Xor ClassificationBitmask.RegularPart
        End If

        Me._classificationBitmask = value
    End Sub

    ''' <summary>
    ''' Item is always set. Part adds Part, Model and RegularPart; Assembly adds Assembly
    ''' and Model; Drawing adds Drawing. Any other type stays Item only.
    ''' </summary>
    Private Shared Function GetClassificationBitmask(fileName As String) As ClassificationBitmask
        ' Starts from the enum's zero value, so only the flags ORed in below are set.
        Dim returnValue As ClassificationBitmask

        returnValue = returnValue Or ClassificationBitmask.Item

        ' The document type is taken from the path's file name alone.
        Select Case Common.DocumentContext.GetDocumentTypeFromFileName(fileName)
            Case DocumentType.Part
                returnValue = returnValue Or ClassificationBitmask.Part Or ClassificationBitmask.Model Or ClassificationBitmask.RegularPart
            Case DocumentType.Assembly
                returnValue = returnValue Or ClassificationBitmask.Assembly Or ClassificationBitmask.Model
            Case DocumentType.Drawing
                returnValue = returnValue Or ClassificationBitmask.Drawing
        End Select

        Return returnValue
    End Function

    Public Overrides ReadOnly Property MassProperties As IMassProperties
        Get
            Return _massProperties
        End Get
    End Property

#End Region

#Region " Protected "

    ''' <summary>
    ''' The base class is disposed first, then the native component is dropped, so Component returns
    ''' Nothing afterwards.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        Me._nativeComponent = Nothing
    End Sub

#End Region

#Region " Friend "

    ''' <summary>
    ''' Replaces any mass properties given to the path-based constructor; the component constructor
    ''' leaves them Nothing until this is called.
    ''' </summary>
    Friend Sub SetMassProperties(massProps As IMassProperties)
        _massProperties = massProps
    End Sub

#End Region

End Class
