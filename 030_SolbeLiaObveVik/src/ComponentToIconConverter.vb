' Turns a bound value into an icon element chosen by document type, for use as a one-way WPF
' binding converter. A Cad.Component is classified by its referenced document, and a Cad.Document
' by its own type. Every other value, including Nothing, stays Unknown. Part, assembly and drawing
' types each get a newly created icon, and anything else gets the logo icon. Each call builds
' fresh elements, since a WPF element can have only one visual parent.
Imports System.Windows.Data
Imports System.Windows

Public Class ComponentToIconConverter
    Implements IValueConverter

    Private _partIcon As UIElement
    Private _assemblyIcon As UIElement
    Private _drawingIcon As UIElement
    Private _unknownIcon As UIElement

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        ' Created up front so that the single fall-through return covers Nothing, values of other
        ' types and the Unknown document type alike.
        Dim defaultIcon As System.Windows.UIElement = New Wpf.Icons.ObveVikLogoIcon


        Dim type As Interfaces.DocumentType = Interfaces.DocumentType.Unknown

        ' Check
        Dim c As Cad.Component = TryCast(value, Cad.Component)
        If c Is Nothing Then
            '___IS THE VALUE A DOCUMENT?
            Dim doc As Cad.Document = TryCast(value, Cad.Document)
            If doc IsNot Nothing Then
                type = doc.Type
            End If
        Else
            ' A component is shown with the icon of the document it references, so a subassembly
            ' occurrence gets the assembly icon.
            type = c.ReferencedDocument.Type
        End If


        Select Case type
            Case Interfaces.DocumentType.Part
                Return New Wpf.Icons.PartIcon

            Case Interfaces.DocumentType.Assembly
                Return New Wpf.Icons.AssemblyIcon

            Case Interfaces.DocumentType.Drawing
                Return New Wpf.Icons.DrawingIcon

            ' Unknown has no icon of its own and falls through to the logo returned below.
            Case Interfaces.DocumentType.Unknown

        End Select

        Return defaultIcon 'Return the default icon
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' One-way only: returning Binding.DoNothing leaves the source untouched.
        Return Binding.DoNothing
    End Function

    Property PartIcon As UIElement
        Get
            Return _partIcon
        End Get
        Set(value As UIElement)
            _partIcon = value
        End Set
    End Property

    Property AssemblyIcon As UIElement
        Get
            Return _assemblyIcon
        End Get
        Set(value As UIElement)
            _assemblyIcon = value
        End Set
    End Property
    Property DrawingIcon As UIElement
        Get
            Return _drawingIcon
        End Get
        Set(value As UIElement)
            _drawingIcon = value
        End Set
    End Property
    Property UnknownIcon As UIElement
        Get
            Return _unknownIcon
        End Get
        Set(value As UIElement)
            _unknownIcon = value
        End Set
    End Property

    Public Property Overlay() As UIElement
        Get
            Return _overlay
        End Get
        Set(value As UIElement)
            _overlay = value
        End Set
    End Property
    Private _overlay As UIElement

End Class
