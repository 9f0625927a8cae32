Imports System.ComponentModel
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Common

''' <summary>
''' Base for one reference found while reading a configuration. Subclasses supply the values
''' from the CAD document. This class keeps the child list and derives the classification flags
''' from ClassificationBitmask.
''' </summary>
Public MustInherit Class DocumentReference : Implements IDocumentReference
	Protected Sub New()

	End Sub

	Public Property Index As Integer Implements IDocumentReference.Index
	Private _modelKey As String
	Private _children As New List(Of IDocumentReference)
	Private disposedValue As Boolean

	Public MustOverride ReadOnly Property IsVirtual As Boolean Implements IDocumentReference.IsVirtual
	Public MustOverride ReadOnly Property IsSuppressed As Boolean Implements IDocumentReference.IsSuppressed
	Public MustOverride ReadOnly Property Name As String Implements IDocumentReference.Name
	Public MustOverride ReadOnly Property ReferencedConfigurationName As String Implements IDocumentReference.ReferencedConfigurationName
	Public MustOverride ReadOnly Property ReferencedDocumentPath As String Implements IDocumentReference.ReferencedDocumentPath
	Public MustOverride ReadOnly Property ExcludeFromBom As Boolean Implements IDocumentReference.ExcludeFromBom
	Public MustOverride ReadOnly Property IsEnvelope As Boolean Implements IDocumentReference.IsEnvelope
	Public MustOverride ReadOnly Property BomQuantity As Double Implements IDocumentReference.BomQuantity
	Public MustOverride ReadOnly Property HasBomQuantity As Boolean Implements IDocumentReference.HasBomQuantity
	Public MustOverride ReadOnly Property BomQuantityPropertyName As String Implements IDocumentReference.BomQuantityPropertyName
	Public MustOverride ReadOnly Property ComponentReference As String Implements IDocumentReference.ComponentReference
	Public MustOverride ReadOnly Property Key As String Implements IDocumentReference.Key
	Public MustOverride ReadOnly Property PartNumber As String Implements IDocumentReference.PartNumber
	Public MustOverride ReadOnly Property ClassificationBitmask As ClassificationBitmask Implements IDocumentReference.ClassificationBitmask
	Public MustOverride ReadOnly Property ComponentDisplayState As ComponentDisplayState? Implements IDocumentReference.ComponentDisplayState
	Public MustOverride ReadOnly Property MassProperties As IMassProperties Implements IDocumentReference.MassProperties

	Public Overridable ReadOnly Property ModelKey As String
		Get
			Return Me._modelKey
		End Get
	End Property

	''' <summary>
	''' Returns the live list, not a copy. Children added or cleared later show up through this
	''' property, and changing the list while it is being enumerated throws.
	''' </summary>
	Public ReadOnly Property Children As IEnumerable(Of IDocumentReference) Implements IDocumentReference.Children
		Get
			Return Me._children
		End Get
	End Property

	''' <summary>
	''' There is no duplicate or Nothing check, so the same reference can be added twice and is
	''' then listed twice.
	''' </summary>
	Public Sub AddChild(ref As IDocumentReference)
		Me._children.Add(ref)
	End Sub

	Public Sub ClearChildren()
		Me._children.Clear()
	End Sub

	''' <summary>
	''' A bitmask can hold several flags at once, so more than one of IsPart, IsAssembly,
	''' IsDrawing and IsCutListItem can be true.
	''' </summary>
	Public ReadOnly Property IsPart As Boolean Implements IDocumentReference.IsPart
		Get
			Return (Me.ClassificationBitmask And ClassificationBitmask.Part) = ClassificationBitmask.Part
		End Get
	End Property

	Public ReadOnly Property IsAssembly As Boolean Implements IDocumentReference.IsAssembly
		Get
			Return (Me.ClassificationBitmask And ClassificationBitmask.Assembly) = ClassificationBitmask.Assembly
		End Get
	End Property

	Public ReadOnly Property IsDrawing As Boolean Implements IDocumentReference.IsDrawing
		Get
			Return (Me.ClassificationBitmask And ClassificationBitmask.Drawing) = ClassificationBitmask.Drawing
		End Get
	End Property

	Public ReadOnly Property IsCutListItem As Boolean Implements IDocumentReference.IsCutListItem
		Get
			Return (Me.ClassificationBitmask And ClassificationBitmask.CutListItem) = ClassificationBitmask.CutListItem
		End Get
	End Property

	Public Property Variables As IDictionary(Of String, Object) Implements IDocumentReference.Variables

	Public Property RowNumber As Integer Implements IDocumentReference.RowNumber

	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not Me.disposedValue Then
		End If
		Me.disposedValue = True
	End Sub

	' This code added by Visual Basic to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in 'Dispose(disposing As Boolean)' above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	Public Overrides Function ToString() As String
		Return $"{ReferencedConfigurationName}@{IO.Path.GetFileName(ReferencedDocumentPath)}"
	End Function

End Class
