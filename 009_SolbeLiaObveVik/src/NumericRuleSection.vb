' Decides whether a text value passes a numeric comparison against the rule's own Value, using
' LessThan, GreaterThan or Equals. DetermineIfApplies builds a comparer delegate on first use and
' reuses it while _comperer is set, so the delegate reflects Value and Operator as they were when
' it was built. The reference value is parsed as Integer first and as Double second. Each tested
' value is parsed the same way, and the rule fails if neither parse works. CreateElement supplies
' the XML for a brand-new rule.
Namespace SolbeLia.ObveVik
  Public Class NumericRuleSection
    Inherits NumericRuleSectionBase

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(parent As ClassificationSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New()
    End Sub

    Public Sub New(element As XElement)
      MyBase.New(element)
    End Sub

    Public Overrides ReadOnly Property IsStatic As Boolean
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Builds the XML for a new rule: a NumericRule element in the Profile 6.0.0 namespace, a fresh
    ''' GUID Id, an Operator that defaults to LessThan, and an xmlns:cw declaration that binds the
    ''' cw prefix to that namespace.
    ''' </summary>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
      Dim cmt = New XElement(XName.Get("NumericRule", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"))
      cmt.Add(New XAttribute(XName.Get("Id"), Guid.NewGuid.ToString))
      cmt.Add(New XAttribute(XName.Get("Operator"), NumericRuleOperator.LessThan))
      cmt.Add(New XAttribute(XName.Get("cw", XNamespace.Xmlns.NamespaceName), XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")))
      Return cmt
    End Function

    ''' <summary>
    ''' Creates the comparer lazily on the first call; later calls only invoke the cached delegate.
    ''' </summary>
    Protected Overloads Overrides Function DetermineIfApplies(ByVal value As String) As Boolean
      If _comperer Is Nothing Then CreateComparer()
      Return _comperer.Invoke(value)
    End Function

    ''' <summary>
    ''' Example: Value "10" with LessThan parses to refValueInt 10. Then "7" gives True, "7.5" fails
    ''' the Integer parse but parses as Double and gives True, and "abc" gives False. Both parses
    ''' use the current culture's number format.
    ''' </summary>
    Private Sub CreateComparer()
      Dim refValueInt As Integer
      Dim refValueString = Me.Value
      If Integer.TryParse(refValueString, refValueInt) Then
        Select Case Me.Operator
          Case NumericRuleOperator.LessThan
            Me._comperer = Function(v As String)
                             Dim i As Integer
                             If Integer.TryParse(v, i) Then Return i < refValueInt
                             Dim d As Double
                             If Double.TryParse(v, d) Then Return d < refValueInt
                             Return False
                           End Function
          Case NumericRuleOperator.GreaterThan
            Me._comperer = Function(v As String)
                             Dim i As Integer
                             If Integer.TryParse(v, i) Then Return i > refValueInt
                             Dim d As Double
                             If Double.TryParse(v, d) Then Return d > refValueInt
                             Return False
                           End Function
          Case NumericRuleOperator.Equals
            Me._comperer = Function(v As String)
                             Dim i As Integer
                             If Integer.TryParse(v, i) Then Return i = refValueInt
                             Dim d As Double
                             If Double.TryParse(v, d) Then Return d = refValueInt
                             Return False
                           End Function
        End Select
        ' Returning here keeps the Double branch below from replacing an Integer-based comparer.
        Return
      End If
      ' Reached only when Value is not an Integer, e.g. "2.5"; with GreaterThan, "3" then compares
      ' 3 > 2.5 and gives True.
      Dim refValueDouble As Double
      If Double.TryParse(refValueString, refValueDouble) Then
        Select Case Me.Operator
          Case NumericRuleOperator.LessThan
            Me._comperer = Function(v As String)
                             Dim i As Integer
                             If Integer.TryParse(v, i) Then Return i < refValueDouble
                             Dim d As Double
                             If Double.TryParse(v, d) Then Return d < refValueDouble
                             Return False
                           End Function
          Case NumericRuleOperator.GreaterThan
            Me._comperer = Function(v As String)
                             Dim i As Integer
                             If Integer.TryParse(v, i) Then Return i > refValueDouble
                             Dim d As Double
                             If Double.TryParse(v, d) Then Return d > refValueDouble
                             Return False
                           End Function
          Case NumericRuleOperator.Equals
            Me._comperer = Function(v As String)
                             Dim i As Integer
                             If Integer.TryParse(v, i) Then Return i = refValueDouble
                             Dim d As Double
                             If Double.TryParse(v, d) Then Return d = refValueDouble
                             Return False
                           End Function
        End Select
        Return
      End If
      ' A Value that is not numeric at all yields a comparer that rejects every input.
      Me._comperer = Function(v As String) False
    End Sub


  End Class
End Namespace
