' Represents the number-generators part of a profile as a section whose children are
' number-generator sections. Callers list the children or look one up by reference. Legacy XML is
' parsed by mapping each child element's local name to a section subclass, then handing over to
' the base parsing. The default XML namespace import places the element built for a new section in
' the profile schema namespace.
Imports <xmlns="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class NumberGeneratorsSection
        Inherits BuiltinProfileSection

        ''' <summary>
        ''' Wraps an existing element.
        ''' </summary>
        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Returns a new list on each call. Every child must be a NumberGeneratorSectionBase, or
        ''' the cast throws.
        ''' </summary>
        Public ReadOnly Property AllNumberGenerators As IEnumerable(Of NumberGeneratorSectionBase)
            Get
                Dim lst = New List(Of NumberGeneratorSectionBase)
                ' The list keeps the order of Children, so callers see the generators in that
                ' order.
                For Each s In Children
                    lst.Add(DirectCast(s, NumberGeneratorSectionBase))
                Next
                Return lst
            End Get
        End Property

        ''' <summary>
        ''' Looks up a generator by reference through FindChild.
        ''' </summary>
        Default Public ReadOnly Property GetGenerator(ref As String) As NumberGeneratorSectionBase
            Get
                Return Me.FindChild(Of NumberGeneratorSectionBase)(ref)
            End Get
        End Property

        ''' <summary>
        ''' Detaches the element from its parent before parsing. Only XmlNumberGenerator and
        ''' EpdmNumberGenerator elements are recognized; any other name throws and stops the parse.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            ' The parent check is needed because XNode.Remove throws InvalidOperationException
            ' when the node has no parent.
            If Me.Element.Parent IsNot Nothing Then Element.Remove()
            Me.ParseLegacyData(Of NumberGeneratorSectionBase)(Me.Element.Elements, "Connections",
                                                              Function(e) As NumberGeneratorSectionBase
                                                                  ' Matching on LocalName ignores the namespace, so an
                                                                  ' element named XmlNumberGenerator is recognized
                                                                  ' whatever namespace it carries.
                                                                  Select Case e.Name.LocalName
                                                                      Case "XmlNumberGenerator"
                                                                          Return New XmlNumberGeneratorSection(e)
                                                                      Case "EpdmNumberGenerator"
                                                                          Return New EpdmNumberGeneratorSection(e)
                                                                      Case Else
                                                                          Throw New InvalidOperationException(
                                                                              "Unrecognized number generator type")
                                                                  End Select
                                                              End Function)
            ' Runs after the generator-specific children are built from the element.
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            ' The literal takes the default namespace from the import above and starts with no
            ' children.
            Dim en = <NumberGenerators></NumberGenerators>
            Return en
        End Function
    End Class

End Namespace
