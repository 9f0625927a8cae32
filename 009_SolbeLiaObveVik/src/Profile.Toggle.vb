' Defines a boolean variable type whose checked and unchecked states are stored as configurable
' strings. The section doubles as a WPF value converter between those strings and Boolean. Convert
' maps stored text to True or False by a case-insensitive comparison with TrueValue and
' FalseValue, and ConvertBack maps a Boolean back to the matching string. New elements default to
' TrueValue "1", an empty FalseValue, and unchecked by default.
Imports System.Windows.Data
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
    <CanBeCreatedByUser(False), CanBeDeletedByUser(False)>
    Partial Public Class ToggleVariableTypeSection
        Inherits VariableTypeSection
        Implements System.Windows.Data.IValueConverter
        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Public Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
        <IsEditableProperty(), PropertyCategory("Behavior")>
        Public Property TrueValue As String
            Get
                Return Me.Property("TrueValue").Value
            End Get
            Set(value As String)
                Me.Property("TrueValue").Value = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("Behavior")>
        Public Property FalseValue As String
            Get
                Return Me.Property("FalseValue").Value
            End Get
            Set(value As String)
                Me.Property("FalseValue").Value = value
            End Set
        End Property
        <IsEditableProperty(), PropertyCategory("Behavior"), HideInEditor>
        Public Property IsCheckedByDefault As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("IsCheckedByDefault").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("IsCheckedByDefault").TypedValue = value
            End Set
        End Property
        Protected _falseValue As String = System.Boolean.FalseString

        Protected Overrides Function CreateElement() As XElement
            ' With these defaults, Convert turns "1" into True and an empty string into False.
            Return <var:Toggle Id=<%= Guid.NewGuid.ToString %> TrueValue=<%= 1.ToString %> FalseValue=<%= String.Empty %> IsCheckedByDefault=<%= System.Boolean.FalseString %>/>
        End Function
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            ' Nothing gives False, but text matching neither value gives Nothing; with the
            ' defaults, "yes" yields Nothing. TrueValue is tested first, so if both values are
            ' equal ignoring case, matching text converts to True.
            If value Is Nothing Then Return False
            Dim text = value.ToString()
            If String.Equals(text, Me.TrueValue, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            ElseIf String.Equals(text, Me.FalseValue, StringComparison.InvariantCultureIgnoreCase) Then
                Return False
            Else
                Return Nothing
            End If
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Nothing or any non-Boolean input yields an empty string, which with the default
            ' FalseValue is the same text as false.
            If value Is Nothing Then Return String.Empty
            If TypeOf value Is Boolean Then
                If CBool(value) Then Return Me.TrueValue Else Return FalseValue
            End If
            Return String.Empty
        End Function
    End Class
End Namespace
