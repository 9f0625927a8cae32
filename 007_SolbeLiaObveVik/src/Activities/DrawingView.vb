' Wraps a CAD view feature as an IDrawingView. It exposes the view's name and the document and
' configuration it references, found by searching the feature's parameters by parameter type.
Option Explicit On
Option Strict On

Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
    Public Class DrawingView
        Implements SolbeLia.ObveVik.Activities.Api.IDrawingView

        Friend Sub New(ByVal view As IFeature)
            _viewFeature = view
        End Sub

        Private _viewFeature As IFeature

        Public ReadOnly Property Name As String Implements IDrawingView.Name
            Get
                Return _viewFeature.Name
            End Get
        End Property

        Public ReadOnly Property ReferencedConfigurationName As String Implements IDrawingView.ReferencedConfigurationName
            Get
                ' The parameter is picked by its type rather than a fixed name, and its value is
                ' then read back through Parameter using the first match's name. With no match the
                ' result is an empty string; with several matches only the first counts.
                Dim p = From par In _viewFeature.Parameters.Values
                        Where par.ParameterType = ParameterType.ReferencedConfigurationName
                        Select par
                Dim retval As String = String.Empty
                If p.Count > 0 Then
                    retval = CStr(_viewFeature.Parameter(p.First.Name).Value)
                End If
                Return retval
            End Get
        End Property

        Public ReadOnly Property ReferencedDocumentName As String Implements IDrawingView.ReferencedDocumentName
            Get
                ' This uses the same lookup as ReferencedConfigurationName, keyed on the
                ' referenced-document parameter type.
                Dim p = From par In _viewFeature.Parameters.Values
                        Where par.ParameterType = ParameterType.ReferencedDocumentName
                        Select par
                Dim retval As String = String.Empty
                If p.Count > 0 Then
                    retval = CStr(_viewFeature.Parameter(p.First.Name).Value)
                End If
                Return retval
            End Get
        End Property
    End Class
End Namespace
