' Wraps a Document Manager component as a document reference. Most properties read the native
' component again on each access instead of storing values, so they reflect its current state. The
' BOM quantity is stored separately through SetBomQuantity. Dispose drops the native component, so
' property reads that depend on it have nothing to read from afterwards.
Imports SolidWorks.Interop.swdocumentmgr

<System.CLSCompliant(False)> _
Public Class DocumentReference
	Inherits SolbeLia.Cad.DocumentReference

#Region "Fields"
	''' <summary>
	''' Source for every live property; set by the constructor and cleared in Dispose.
	''' </summary>
	Private _nativeComponent As ISwDMComponent10
	Private _key As String
	Private _classificationBitmask As Interfaces.Cad.ClassificationBitmask
#End Region

#Region "Constructor"
	Friend Sub New(nativeComponent As ISwDMComponent10)
		_nativeComponent = nativeComponent
	End Sub
#End Region

	Public Overrides ReadOnly Property ExcludeFromBom As Boolean
		Get
			' Only the value 1 counts as excluded; any other value reads as False.
			Return _nativeComponent.ExcludeFromBOM = 1
		End Get
	End Property
	Public Overrides ReadOnly Property IsSuppressed As Boolean
		Get
			Return _nativeComponent.IsSuppressed()
		End Get
	End Property
	Public Overrides ReadOnly Property IsVirtual As Boolean
		Get
			Return _nativeComponent.IsVirtual
		End Get
	End Property
	Public Overrides ReadOnly Property IsEnvelope As Boolean
		Get
			Return _nativeComponent.IsEnvelope()
		End Get
	End Property
	Public Overrides ReadOnly Property Name As String
		Get
			' Name comes from Name2 on the native component.
			Return _nativeComponent.Name2
		End Get
	End Property
	Public Overrides ReadOnly Property ReferencedConfigurationName As String
		Get
			Return _nativeComponent.ConfigurationName
		End Get
	End Property
	Public Overrides ReadOnly Property ReferencedDocumentPath As String
		Get
			Return _nativeComponent.PathName
		End Get
	End Property
	Public Overrides ReadOnly Property ComponentReference As String
		Get
			Return _nativeComponent.ComponentReference
		End Get
	End Property
	Public Overrides ReadOnly Property PartNumber As String
		Get
			Return String.Empty
		End Get
	End Property
	''' <summary>
	''' ModelKey and Key both return the same field.
	''' </summary>
	Public Overrides ReadOnly Property ModelKey As String
		Get
			Return _key
		End Get
	End Property
	Public Overrides ReadOnly Property Key As String
		Get
			Return _key
		End Get
	End Property
	Public Overrides ReadOnly Property ClassificationBitmask As Interfaces.Cad.ClassificationBitmask
		Get
			Return _classificationBitmask
		End Get
	End Property
	Public Overrides ReadOnly Property ComponentDisplayState As Interfaces.Cad.ComponentDisplayState?
		Get
			' Always Show, whatever the native component holds.
			Return Interfaces.Cad.ComponentDisplayState.Show
		End Get
	End Property
	Public Overrides ReadOnly Property MassProperties As Interfaces.Cad.IMassProperties
		Get
			' As for a SolidWorksDocumentReference read from a component: no mass of its own.
			Return Nothing
		End Get
	End Property

#Region "IDisposable"
	Protected Overrides Sub Dispose(disposing As Boolean)
		MyBase.Dispose(disposing)
		' Cleared after the base disposal; the live properties read this field, so they cannot be
		' used after Dispose.
		_nativeComponent = Nothing
	End Sub
#End Region

#Region "BOM Quantity"
	Private _bomQuantityPropertyName As String
	Private _bomQuantity As Double
	Private _hasBomQuantity As Boolean

	''' <summary>
	''' Called after construction; until then HasBomQuantity is False, BomQuantity is 0 and the
	''' property name is Nothing.
	''' </summary>
	Friend Sub SetBomQuantity(hasValue As Boolean, value As Double, propertyName As String)
		_bomQuantity = value
		_hasBomQuantity = hasValue
		_bomQuantityPropertyName = propertyName
	End Sub

	Public Overrides ReadOnly Property BomQuantityPropertyName As String
		Get
			Return _bomQuantityPropertyName
		End Get
	End Property

	Public Overrides ReadOnly Property BomQuantity As Double
		Get
			Return _bomQuantity
		End Get
	End Property

	Public Overrides ReadOnly Property HasBomQuantity As Boolean
		Get
			Return _hasBomQuantity
		End Get
	End Property
#End Region


End Class
