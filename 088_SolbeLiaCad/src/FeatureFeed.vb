' Extends a document feed with three feature references, which are set once at construction and
' read back through read-only properties. The shorter constructor forwards to the full one, which
' passes document, message, source and trace level to the base before storing the features.
Imports System.Diagnostics
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' Feed about a feature, carrying its previous, parent and child features exactly as passed.
''' </summary>
Public Class FeatureFeed
    Inherits DocumentFeed
    Implements IFeatureFeed

    ''' <summary>
    ''' Assigned only in the constructor, so these three stay fixed for the feed's lifetime.
    ''' </summary>
    Private _childFeature As IFeature
    Private _parentFeature As IFeature
    Private _previousFeature As IFeature

    ''' <summary>
    ''' Defaults the trace level to Verbose.
    ''' </summary>
    Public Sub New(document As IDocument, message As String, source As Object, previousFeature As IFeature, parentFeature As IFeature, childFeature As IFeature)
        Me.New(document, message, source, TraceLevel.Verbose, previousFeature, parentFeature, childFeature)

    End Sub

    Public Sub New(document As IDocument, message As String, source As Object, traceLevel As TraceLevel, previousFeature As IFeature, parentFeature As IFeature, childFeature As IFeature)
        MyBase.New(document, message, source, traceLevel)
        ' No argument is checked, so any of the three features may be Nothing.
        _parentFeature = parentFeature
        _childFeature = childFeature
        _previousFeature = previousFeature

    End Sub

    Public ReadOnly Property ChildFeature As IFeature Implements IFeatureFeed.ChildFeature
        Get
            Return _childFeature
        End Get
    End Property

    Public ReadOnly Property ParentFeature As IFeature Implements IFeatureFeed.ParentFeature
        Get
            Return _parentFeature
        End Get
    End Property

    ''' <summary>
    ''' Like the other two getters, this returns the stored reference with no lookup.
    ''' </summary>
    Public ReadOnly Property PreviousFeature As IFeature Implements IFeatureFeed.PreviousFeature
        Get
            Return _previousFeature
        End Get
    End Property
End Class
