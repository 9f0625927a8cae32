' Wraps one synchronization element of a list together with its owning ListSection. Parse picks
' the subclass from the element's local name, and Name reports that name back. IsEnabled and any
' other attributes go through the AttributeValue default property.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
  Public Class ListSynchronizationSection

    Private _section As ListSection
    Private _element As XElement

    Public Sub New(e As XElement, section As ListSection)
      _section = section
      _element = e
    End Sub

    Public Overridable ReadOnly Property Name As String
      Get
        Return _element.Name.LocalName
      End Get
    End Property

    Public ReadOnly Property Element As XElement
      Get
        Return _element
      End Get
    End Property

    ''' <summary>
    ''' A missing or unparseable IsEnabled reads as False. The setter writes "True" or "False",
    ''' adding the attribute where it is missing.
    ''' </summary>
    Public Property IsEnabled As Boolean
      Get
        Dim l As Boolean
        Boolean.TryParse(Me.AttributeValue("IsEnabled", Element), l)
        Return l
      End Get
      Set(value As Boolean)
        AttributeValue("IsEnabled", Element) = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
      End Set
    End Property

    Public ReadOnly Property List As ListSection
      Get
        Return _section
      End Get
    End Property

    Friend Shared Function Parse(e As XElement, s As ListSection) As ListSynchronizationSection
      Dim r As ListSynchronizationSection
      ' Matching uses only the local name, so the namespace is ignored. The ManualSynchronization
      ' element maps to the ManualSynchronisation class, and any unknown name throws
      ' ArgumentException.
      Select Case e.Name.LocalName
        Case "ManualSynchronization"
          r = New ManualSynchronisation(e, s)
        Case "OnStartSynchronization"
          r = New OnStartSynchronization(e, s)
        Case "OnDemandSynchronization"
          r = New OnDemandSynchronization(e, s)
        Case Else
          Throw New ArgumentException("Invalid list synchronization type: " & e.Name.LocalName)
      End Select

      Return r
    End Function

    ''' <summary>
    ''' A missing attribute reads as String.Empty rather than Nothing. Writes go through
    ''' SetAttributeValue, which creates the attribute when absent and removes it when the value is
    ''' Nothing.
    ''' </summary>
    Protected Default Property AttributeValue(attributeName As String, element As XElement) As String
      Get
        Dim at As XAttribute = element.Attribute(attributeName)
        If at Is Nothing Then
          Return String.Empty
        Else
          Return at.Value
        End If
      End Get
      Set(value As String)
        element.SetAttributeValue(attributeName, value)
      End Set
    End Property
  End Class

End Namespace
