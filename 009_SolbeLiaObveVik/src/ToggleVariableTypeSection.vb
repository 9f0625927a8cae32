' Variable type for a checkbox-style toggle whose stored value is text, and which also serves as a
' WPF IValueConverter between that text and a Boolean. TrueValue and FalseValue are the strings
' for checked and unchecked. Convert maps stored text to a Boolean, and ConvertBack maps a Boolean
' back to one of those two strings. New elements use "1" for checked, an empty string for
' unchecked, and start unchecked.
Imports SolbeLia.Library.Xml
Imports System.Xml.Linq
Imports System.Globalization
Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(false), CanBeDeletedByUser(false)> _
Public Class ToggleVariableTypeSection
    Inherits VariableTypeSection
    Implements System.Windows.Data.IValueConverter

#Region " SERIALIZATION "
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Dim result As XElement = <var:Toggle xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
                                     Id=<%= Guid.NewGuid.ToString() %>
                                     TrueValue=<%= (1).ToString() %>
                                     FalseValue=<%= String.Empty %>
                                     IsCheckedByDefault=<%= Boolean.FalseString %>/>
        Return result
    End Function
#End Region

#Region " CONSTRUCTION "
    Public Sub New()
        MyBase.New
    End Sub

#End Region

#Region " PROPERTIES "

    <PropertyCategory("Behavior")> _
    <IsEditableProperty()> _
    Public Property TrueValue As String
        Get
            Return [Property]("TrueValue").Value
        End Get
        Set(ByVal value As String)
            [Property]("TrueValue").Value = value
        End Set
    End Property

    <PropertyCategory("Behavior")> _
    <IsEditableProperty()> _
    Public Property FalseValue As String
        Get
            Return [Property]("FalseValue").Value
        End Get
        Set(ByVal value As String)
            [Property]("FalseValue").Value = value
        End Set
    End Property

    <PropertyCategory("Behavior")> _
    <IsEditableProperty(), HideInEditor()> _
    Public Property IsCheckedByDefault As Boolean
        Get
            Return TypedProperty(Of Boolean)("IsCheckedByDefault").TypedValue
        End Get
        Set(ByVal value As Boolean)
            TypedProperty(Of Boolean)("IsCheckedByDefault").TypedValue = value
        End Set
    End Property

#End Region

    Private ReadOnly _FalseValue As String = Boolean.FalseString

#Region " ITOGGLEVARIABLECONVERTER IMPLEMENTATION "
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' A missing value counts as unchecked.
        If (value Is Nothing) Then
            Return False
        End If
        Dim s As String = value.ToString()
        ' Matching ignores case and culture, and TrueValue is tested first, so it wins if both
        ' strings are equal. With the defaults "1" and "", the input "1" gives True, "" gives
        ' False, and "yes" matches neither and gives Nothing rather than False.
        If (String.Equals(s, TrueValue, StringComparison.InvariantCultureIgnoreCase)) Then
            Return True
        ElseIf (String.Equals(s, FalseValue, StringComparison.InvariantCultureIgnoreCase)) Then
            Return False
        End If
        Return Nothing
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Nothing and non-Boolean input both give an empty string; with the default FalseValue of
        ' "" that is the same text as unchecked.
        If (value Is Nothing) Then
            Return String.Empty
        End If
        If (TypeOf (value) Is Boolean) Then
            Dim b As Boolean = CType(value, Boolean)
            If (b) Then
                Return TrueValue
            Else
                Return FalseValue
            End If
        End If
        Return String.Empty
    End Function
#End Region

End Class
End Namespace
