' Represents one cut-list item of a model as a document reference. The constructor takes
' everything it needs from the native cut-list item at creation: the normalised model path, the
' name, a key, the exclusion flag, the classification and the custom properties. After that,
' properties only return stored fields or fixed values. BOM quantity is not read from the item; a
' caller supplies it later through SetBomQuantity.
Imports System.Collections.Generic
Imports System.Linq

Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.swdocumentmgr

Public Class CutListItemReference
	Inherits SolbeLia.Cad.DocumentReference

	''' <summary>
	''' Holds the property-name array and the matching value array, where index i of one pairs with
	''' index i of the other.
	''' </summary>
	Private _rawProps As Tuple(Of Object, Object)

	Private _excludeFromBom As Boolean
	Private _isSuppressed As Boolean
	Private _name As String
	Private _configurationName As String
	Private _path As String

#Region "Constructor"

	Friend Sub New(cutListItem As ISwDMCutListItem4, modelPath As String,
				   referencedConfigurationName As String, index As Integer)

		' Rebuilds the path with the extension upper-cased, so "C:\m\Part.sldprt" becomes
		' "C:\m\Part.SLDPRT".
		Dim path As String = IO.Path.GetDirectoryName(modelPath)
		Dim name = IO.Path.GetFileNameWithoutExtension(modelPath)
		Dim extension = IO.Path.GetExtension(modelPath).ToUpper()
		_path = IO.Path.Combine(path, name & extension)

		_name = cutListItem.Name
		_configurationName = referencedConfigurationName
		_key = _name & "@" & _configurationName & "@" & IO.Path.GetFileName(_path)
		_key = _key.Replace("_temp_", "")
		' Name gets the index suffix, so index 3 gives "Item1-3", while Key keeps the unsuffixed
		' name.
		_name = _name & "-" & index
		' Cut-list items are never reported as suppressed.
		_isSuppressed = False
		' ExcludeFromBom is True only for the Excluded status; every other status counts as
		' included.
		_excludeFromBom = (cutListItem.ExcludeFromCutlist =
						   swDMCutListExclusionStatus_e.swDMCutListStatus_Excluded)
		MyBase.Index = index
		_classificationBitmask = GetClassificationBitmask(cutListItem)

		Dim propertyNames As Array = cutListItem.GetCustomPropertyNames()
		Dim propertyValues = New List(Of String)
		For Each propertyName As String In propertyNames.Cast(Of String).ToList()
			Dim valOut = String.Empty
			Dim typeOut = SwDmCustomInfoType.swDmCustomInfoText
			' Only the returned value is kept; typeOut and valOut are passed in but not read
			' afterwards.
			Dim propertyValue = cutListItem.GetCustomPropertyValue2(propertyName, typeOut, valOut)
			propertyValues.Add(propertyValue)
		Next

		' The names stay as the original native array, and the values become a String array built
		' in the same loop order.
		_rawProps = New Tuple(Of Object, Object)(propertyNames, propertyValues.ToArray())

	End Sub

	Public ReadOnly Property RawProps() As Tuple(Of Object, Object)
		Get
			Return _rawProps
		End Get
	End Property

#End Region

#Region "Properties"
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
			Return _configurationName
		End Get
	End Property
	Public Overrides ReadOnly Property ReferencedDocumentPath As String
		Get
			Return _path
		End Get
	End Property
	''' <summary>
	''' This reference is never virtual or an envelope, and it has no component reference or part
	''' number of its own.
	''' </summary>
	Public Overrides ReadOnly Property IsVirtual As Boolean
		Get
			Return False
		End Get
	End Property
	Public Overrides ReadOnly Property IsEnvelope As Boolean
		Get
			Return False
		End Get
	End Property
	Public Overrides ReadOnly Property ComponentReference As String
		Get
			Return String.Empty
		End Get
	End Property
	Public Overrides ReadOnly Property PartNumber As String
		Get
			Return String.Empty
		End Get
	End Property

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

	Private ReadOnly _key As String
	Public Overrides ReadOnly Property Key As String
		Get
			Return _key
		End Get
	End Property

#End Region

#Region "IDisposable"
	Protected Overrides Sub Dispose(disposing As Boolean)
		MyBase.Dispose(disposing)
	End Sub
#End Region

#Region "Interface"
	Private ReadOnly _classificationBitmask As ClassificationBitmask
	Public Overrides ReadOnly Property ClassificationBitmask As ClassificationBitmask
		Get
			Return _classificationBitmask
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentDisplayState As ComponentDisplayState?
		Get
			' Always Show, whatever the cut-list item holds.
			Return Interfaces.Cad.ComponentDisplayState.Show
		End Get
	End Property

	Public Overrides ReadOnly Property MassProperties As IMassProperties
		Get
			' No mass properties are provided for cut-list items.
			Return Nothing
		End Get
	End Property
#End Region

	''' <summary>
	''' Each of the three known cut-list types maps to itself, which gives GetClassificationBitmask
	''' a nullable value to branch on.
	''' </summary>
	Private Shared Function GetCutListItemType(cutListItem As ISwDMCutListItem4) As swDMCutListType_e?
		Select Case cutListItem.CutlistType
			Case swDMCutListType_e.swDMCutListType_Sheetmetal
				Return swDMCutListType_e.swDMCutListType_Sheetmetal
			Case swDMCutListType_e.swDMCutListType_SolidBody
				Return swDMCutListType_e.swDMCutListType_SolidBody
			Case swDMCutListType_e.swDMCutListType_Weldment
				Return swDMCutListType_e.swDMCutListType_Weldment
			Case Else
				' Unrecognised cut-list types give Nothing.
				Return Nothing
		End Select
	End Function

	''' <summary>
	''' Starts from the zero enum value. Every item gets Item. The three known types add
	''' CutListItem plus one type-specific flag. Any other type gets Item only.
	''' </summary>
	Private Shared Function GetClassificationBitmask(cutListItem As ISwDMCutListItem4) As ClassificationBitmask
		Dim classification As ClassificationBitmask = Nothing
		classification = classification Or Interfaces.Cad.ClassificationBitmask.Item
		Select Case GetCutListItemType(cutListItem)
			Case swDMCutListType_e.swDMCutListType_Sheetmetal
				classification = classification Or Interfaces.Cad.ClassificationBitmask.CutListItem
				classification = classification Or Interfaces.Cad.ClassificationBitmask.SheetMetalCutListItem
			Case swDMCutListType_e.swDMCutListType_SolidBody
				classification = classification Or Interfaces.Cad.ClassificationBitmask.CutListItem
				classification = classification Or Interfaces.Cad.ClassificationBitmask.BodyCutListItem
			Case swDMCutListType_e.swDMCutListType_Weldment
				classification = classification Or Interfaces.Cad.ClassificationBitmask.CutListItem
				classification = classification Or Interfaces.Cad.ClassificationBitmask.WeldmentCutListItem
		End Select

		Return classification
	End Function

	''' <summary>
	''' Returns the index-suffixed Name, for example "Item1-3".
	''' </summary>
	Public Overrides Function ToString() As String
		Return Name
	End Function
End Class
