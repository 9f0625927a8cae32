' Defines variable-type sections kept in the VariableDefinition XML namespace: a generic
' VariableType wrapper plus Toggle and User kinds. Each kind's CreateElement builds a fresh
' element with a new Guid Id and defaults, which Toggle's properties read back by name. The
' wrapper's ParseLegacyData unwraps the nested form, where a VariableType element holds the
' concrete kind as its child, by moving the Id onto that child and handing it to ReplceWith for
' the matching subclass. Toggle also serves as a WPF value converter between its stored strings
' and Boolean.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Data

Namespace SolbeLia.ObveVik

    <CanBeDeletedByUser(False), CanBeCreatedByUser(False)>
    Public Class ToggleVariableTypeSection
        Inherits VariableTypeSection
        Implements IValueConverter

        Private _falseValue As String = Boolean.FalseString

        Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub


        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Text that Convert maps to True (ignoring case) and ConvertBack returns for True; new
        ''' elements seed it with "1".
        ''' </summary>
        <IsEditableProperty, Category("Behavior")>
        Public Property TrueValue() As String
            Get
                Return Me.[Property]("TrueValue").Value
            End Get
            Set
                Me.[Property]("TrueValue").Value = value
            End Set
        End Property


        ''' <summary>
        ''' Text that maps to False; new elements seed it empty, so with defaults an empty string
        ''' converts to False.
        ''' </summary>
        <IsEditableProperty, Category("Behavior")>
        Public Property FalseValue() As String
            Get
                Return Me.[Property]("FalseValue").Value
            End Get
            Set
                Me.[Property]("FalseValue").Value = value
            End Set
        End Property


        ''' <summary>
        ''' Read and written as a typed Boolean; CreateElement seeds it with Boolean.FalseString.
        ''' </summary>
        <IsEditableProperty, Category("Behavior"), HideInEditor()>
        Public Property IsCheckedByDefault() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("IsCheckedByDefault").TypedValue
            End Get
            Set
                TypedProperty(Of Boolean)("IsCheckedByDefault").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Every call yields a fresh Guid Id, TrueValue "1", empty FalseValue, IsCheckedByDefault
        ''' False, and a var prefix declaration for the namespace.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Dim xmlns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"


            Dim element As XElement = New XElement(xmlns.GetName("Toggle"))
            element.Add(New XAttribute(XName.Get("Id"), Guid.NewGuid.ToString()))
            element.Add(New XAttribute(XName.Get("TrueValue"), "1"))
            element.Add(New XAttribute(XName.Get("FalseValue"), String.Empty))
            element.Add(New XAttribute(XName.Get("IsCheckedByDefault"), Boolean.FalseString))
            element.Add(New XAttribute(XNamespace.Xmlns.GetName("var"), xmlns.NamespaceName))

            Return element
        End Function


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' A missing value counts as unchecked, unlike an unmatched string, which yields
            ' Nothing.
            If value Is Nothing Then Return False

            Dim strValue As String = value.ToString()
            ' TrueValue is tested first, so if both values are equal True wins; with defaults "1"
            ' gives True, "" gives False and "yes" falls through to Nothing.
            If String.Equals(strValue, TrueValue, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            ElseIf String.Equals(strValue, FalseValue, StringComparison.InvariantCultureIgnoreCase) Then
                Return False
            End If

            Return Nothing
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Nothing and non-Boolean input both give an empty string; with the default empty
            ' FalseValue, False gives the same result.
            If value Is Nothing Then Return String.Empty

            If TypeOf value Is Boolean Then
                If CBool(value) Then
                    Return TrueValue
                Else
                    Return FalseValue
                End If
            End If

            Return String.Empty
        End Function
    End Class

    <CanBeDeletedByUser(False), CanBeCreatedByUser(False)>
    Public Class UserVariableTypeSection
        Inherits VariableTypeSection
        Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub


        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Dim xmlns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
            ' User elements carry only an Id and the var namespace declaration, with no further
            ' settings.
            Dim element As XElement = New XElement(xmlns.GetName("User"))
            element.Add(New XAttribute(XName.Get("Id"), Guid.NewGuid.ToString()))
            element.Add(New XAttribute(XNamespace.Xmlns.GetName("var"), xmlns.NamespaceName))
            Return element
        End Function
    End Class


    <CanBeDeletedByUser(False), CanBeCreatedByUser(False)>
    Public Class VariableTypeSection
        Inherits UserDefinedProfileSection

#Region "Protected"

        Protected Overrides Sub ParseLegacyData()
            ' Unwrapping runs only for the plain VariableTypeSection; any subclass has
            ' VariableTypeSection as its direct base and takes the base path instead.
            If Not Me.GetType().BaseType Is GetType(UserDefinedProfileSection) Then
                MyBase.ParseLegacyData()
                Return
            End If

            With Element
                ' The wrapper must hold the concrete kind as its first child; First throws if it
                ' has none.
                Dim subSectionElement As XElement = .Elements.First

                ' The Id is detached before being added, so the child takes it over and the
                ' wrapper keeps no copy; this happens before the name check, so an unknown kind
                ' still loses it from the wrapper.
                Dim id = .Attribute(XName.Get("Id"))
                id.Remove()
                subSectionElement.Add(id)

                Dim newSection As VariableTypeSection = Nothing
                ' The child's local name picks the subclass, e.g. a Text child becomes a
                ' TextVariableTypeSection; unknown names leave newSection Nothing.
                Select Case subSectionElement.Name.LocalName
                    Case "Color" : newSection = ReplceWith(Of ColorVariableTypeSection)(subSectionElement)
                    Case "Command" : newSection = ReplceWith(Of CommandVariableTypeSection)(subSectionElement)
                    Case "DateTime" : newSection = ReplceWith(Of DateVariableTypeSection)(subSectionElement)
                    Case "DimensionLink" : newSection = ReplceWith(Of DimensionLinkVariableTypeSection)(subSectionElement)
                    Case "Format" : newSection = ReplceWith(Of FormatVariableTypeSection)(subSectionElement)
                    Case "List" : newSection = ReplceWith(Of ListVariableTypeSection)(subSectionElement)
                    Case "Material" : newSection = ReplceWith(Of MaterialVariableTypeSection)(subSectionElement)
                    Case "NumberSequence" : newSection = ReplceWith(Of NumberSequenceVariableTypeSection)(subSectionElement)
                    Case "Selector" : newSection = ReplceWith(Of SelectorVariableTypeSection)(subSectionElement)
                    Case "Text" : newSection = ReplceWith(Of TextVariableTypeSection)(subSectionElement)
                    Case "Toggle" : newSection = ReplceWith(Of ToggleVariableTypeSection)(subSectionElement)
                    Case "User" : newSection = ReplceWith(Of UserVariableTypeSection)(subSectionElement)
                End Select

                If newSection IsNot Nothing Then
                    ' If the replacement reaches this method, the type check at the top routes it
                    ' to the base path rather than unwrapping again.
                    newSection.ParseLegacyData()
                End If

            End With

        End Sub

        Protected Overrides Function CreateElement() As XElement
            Dim xmlns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
            ' New plain sections use the same nested shape as legacy data, with a single-line,
            ' non-multiline Text child as the default kind and the Id on the wrapper.
            Dim element = New XElement(xmlns.GetName("VariableType"))
            element.Add(New XAttribute(XName.Get("Id"), Guid.NewGuid.ToString()))
            element.Add(New XAttribute(XNamespace.Xmlns.GetName("var"), xmlns.NamespaceName))

            Dim textElement As New XElement(xmlns.GetName("Text"))
            textElement.Add(New XAttribute(XName.Get("IsMultiline"), False.ToString(CultureInfo.InvariantCulture)))
            textElement.Add(New XAttribute(XName.Get("Lines"), "1"))

            element.Add(textElement)
            Return element
        End Function

#End Region

#Region "Public"

        Public ReadOnly Property Variable() As VariableSection
            Get
                ' A parent of another type throws InvalidCastException here; no parent gives
                ' Nothing.
                Return CType(Parent, VariableSection)
            End Get
        End Property


#End Region

#Region "Construction and Destruction"

        Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(CType(parent, ProfileSection), serializedSection)
        End Sub


        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub


        Public Sub New()
            MyBase.New()
        End Sub

#End Region


    End Class
End Namespace
