' Wraps a CAD sheet feature as an IDrawingSheet. Activation and the name are forwarded to the
' feature, and its drawing-view children are exposed as DrawingView wrappers.
Option Explicit On
Option Strict On

Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
    Public Class DrawingSheet
        Implements SolbeLia.ObveVik.Activities.Api.IDrawingSheet

        Friend Sub New(ByVal sheetFeature As IFeature)
            _sheetFeature = sheetFeature
        End Sub

        ''' <summary>
        ''' This is the wrapped feature and is set only by the constructor, so every member reads
        ''' its data live from it.
        ''' </summary>
        Private _sheetFeature As IFeature

        Public Sub Activate() Implements Global.SolbeLia.ObveVik.Activities.Api.IDrawingSheet.Activate
            _sheetFeature.Activate()
        End Sub

        Public ReadOnly Property Name As String Implements Global.SolbeLia.ObveVik.Activities.Api.IDrawingSheet.Name
            Get
                Return _sheetFeature.Name
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean Implements Global.SolbeLia.ObveVik.Activities.Api.IDrawingSheet.IsEmpty
            Get
                ' Every child feature is counted, not only views, so a sheet whose only children
                ' are of other types is not empty and still yields no Views.
                Return _sheetFeature.ChildFeatures.Count = 0
            End Get
        End Property

        Public ReadOnly Property Views As IEnumerable(Of IDrawingView) Implements Global.SolbeLia.ObveVik.Activities.Api.IDrawingSheet.Views
            Get
                ' The query is lazy, so each enumeration filters the current children again and
                ' builds fresh DrawingView wrappers.
                Return From v In _sheetFeature.ChildFeatures.Values
                        Where v.Type = FeatureType.DrawingView
                        Select New DrawingView(v)
            End Get
        End Property
    End Class
End Namespace
