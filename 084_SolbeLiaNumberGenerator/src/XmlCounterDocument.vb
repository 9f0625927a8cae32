' Wraps an XML counter file so callers can read, advance and format a number sequence, then save
' it. The shared Load and LoadFromStream functions look at the root element's name and namespace
' to choose a subclass: SimpleCounterDocument for a single-counter root, or LegacyCounterDocument
' for a series root that holds several Counter children. The base class keeps CurrentValue on
' whichever element the subclass returns from CounterElement. Bounds and increment are always read
' from the document root. Each read and write goes straight to the XML, so the document is the
' only state, and Save persists it.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Xml.Linq
Imports System.IO
Imports SolbeLia.NumberGenerator.Exceptions

Public MustInherit Class CounterDocument

    ''' <summary>
    ''' Starts True and becomes False only after Save or after the file-name Load, so both a
    ''' parameterless construction and LoadFromStream report a new document.
    ''' </summary>
    Private _isNewAndNotSaved As Boolean = True
    Private _document As XDocument

    Protected Sub New(ByVal document As XDocument)
        _document = document
    End Sub

    Protected Sub New()
    End Sub

    Public ReadOnly Property IsNewAndNotSaved As Boolean
        Get
            Return _isNewAndNotSaved
        End Get
    End Property

    ''' <summary>
    ''' When no document was passed in, the first access builds a default one through
    ''' CreateCounterDocument and keeps it, so later calls all work on the same tree.
    ''' </summary>
    Public ReadOnly Property Document As XDocument
        Get
            If _document Is Nothing Then
                _document = CreateCounterDocument()
            End If
            Return _document
        End Get
    End Property

    ''' <summary>
    ''' A missing or non-numeric CurrentValue attribute reads as 0, because TryParse leaves val at 0
    ''' on failure.
    ''' </summary>
    Public Property CurrentValue() As Integer
        Get
            Dim val As Integer = 0
            Integer.TryParse(CounterElement.@CurrentValue, val)
            Return val
        End Get
        Set(ByVal value As Integer)
            CounterElement.@CurrentValue = value.ToString()
        End Set
    End Property

    Public Sub Save(ByVal fileName As String)
        Document.Save(fileName)
        _isNewAndNotSaved = False
    End Sub

    Protected MustOverride ReadOnly Property CounterElement As XElement

    Public MustOverride Function FormattedValue(ByVal counterValue As Integer) As String

    ''' <summary>
    ''' The default tree has a single-counter root starting at 0 with an increment of 1 and no
    ''' bounds, digits, prefix or suffix.
    ''' </summary>
    Protected Overridable Function CreateCounterDocument() As XDocument
        Dim newDocument = _
            <?xml version="1.0" encoding="utf-8"?>
                <ng:Counter xmlns:ng="http://www.solbelia.com/Schemas/ObveVik/XmlNumberGenerator.1.1.0.xsd" CurrentValue="0" Increment="1"/>
        Return newDocument
    End Function

    ''' <summary>
    ''' Uses the same format check as Load but leaves IsNewAndNotSaved True. Any failure, including
    ''' the unrecognised-format exception thrown inside the Try, is rethrown as one
    ''' InvalidNumberGeneratorFileException that carries the inner message.
    ''' </summary>
    Public Shared Function LoadFromStream(ByVal s As System.IO.Stream, ByVal counterRef As String) As CounterDocument
        Try
            Dim xmlDoc As XDocument = XDocument.Load(s)

            ' XDocument.Elements yields only the root, so this test checks the root's name and
            ' namespace and nothing deeper.
            If xmlDoc.Elements(XName.Get("Counter", "http://www.solbelia.com/Schemas/ObveVik/XmlNumberGenerator.1.1.0.xsd")).Count > 0 Then
                Return New SimpleCounterDocument(xmlDoc)
            ElseIf xmlDoc.Elements(XName.Get("NumberSeries", "http://www.solbelia.com/Schemas/ObveVik/XmlNumberGenerator.1.0.0.xsd")).Count > 0 Then
                Return New LegacyCounterDocument(xmlDoc, counterRef)
            Else
                Throw New InvalidNumberGeneratorFileException("Number generator file format was not recoginzed.")
            End If

        Catch ex As Exception
            Throw New InvalidNumberGeneratorFileException("Error occured while loading number generator file: " & ex.Message, ex)
        End Try

    End Function

    Public Shared Function Load(ByVal fileName As String, ByVal counterRef As String) As CounterDocument
        Try
            Dim xmlDoc As XDocument = XDocument.Load(fileName)

            If xmlDoc.Elements(XName.Get("Counter", "http://www.solbelia.com/Schemas/ObveVik/XmlNumberGenerator.1.1.0.xsd")).Count > 0 Then
                ' The object initializer can set the private flag because this code runs inside
                ' CounterDocument itself.
                Return New SimpleCounterDocument(xmlDoc) With {._isNewAndNotSaved = False}
            ElseIf xmlDoc.Elements(XName.Get("NumberSeries", "http://www.solbelia.com/Schemas/ObveVik/XmlNumberGenerator.1.0.0.xsd")).Count > 0 Then
                Return New LegacyCounterDocument(xmlDoc, counterRef) With {._isNewAndNotSaved = False}
            Else
                Throw New InvalidNumberGeneratorFileException("Number generator file format was not recoginzed.")
            End If

        Catch ex As Exception
            Throw New InvalidNumberGeneratorFileException("Error occured while loading number generator file: " & ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' An absent or empty attribute, or text that does not parse, gives Nothing, which means no
    ''' upper limit. Assigning Nothing removes the attribute.
    ''' </summary>
    Public Property UpperBound() As Integer?
        Get
            If String.IsNullOrEmpty(Document.Root.@UpperBound) Then
                Return Nothing
            Else
                Dim max As Integer = Integer.MaxValue
                If Integer.TryParse(Document.Root.@UpperBound, max) Then
                    Return max
                Else
                    Return Nothing
                End If
            End If
        End Get
        Set(ByVal value As Integer?)
            If value.HasValue Then
                Document.Root.@UpperBound = value.Value.ToString()
            Else
                Document.Root.@UpperBound = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' An absent or unparseable LowerBound gives Nothing, so the increment methods apply no
    ''' minimum.
    ''' </summary>
    Public Property LowerBound() As Integer?
        Get
            Dim min As Integer = 0
            If Integer.TryParse(Document.Root.@LowerBound, min) Then
                Return min
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Integer?)
            If value.HasValue Then
                Document.Root.@LowerBound = value.Value.ToString()
            Else
                Document.Root.@LowerBound = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when unparseable. Callers then fall back to a step of 1.
    ''' </summary>
    Public Property Increment() As Integer?
        Get
            Dim parsedIncrement As Integer = 1
            If Integer.TryParse(Document.Root.@Increment, parsedIncrement) Then
                Return parsedIncrement
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Integer?)
            If value.HasValue Then
                Document.Root.@Increment = value.Value.ToString()
            Else
                Document.Root.@Increment = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' When the current value is below LowerBound it is raised to that bound and returned without
    ''' adding a step. For example, LowerBound 10 and CurrentValue 3 give 10. Otherwise it adds the
    ''' step and checks the upper bound. With CurrentValue 5, Increment 2 and UpperBound 6, the next
    ''' value 7 throws UpperBoundException and leaves CurrentValue at 5.
    ''' </summary>
    Public Overridable Function IncrementByOne() As Integer
        If LowerBound.HasValue AndAlso CurrentValue < LowerBound.Value Then
            CurrentValue = LowerBound.Value
        Else
            Dim actualIncrement As Integer = If(Increment.HasValue, Increment.Value, 1)
            Dim nextValue As Integer = CurrentValue + actualIncrement
            If UpperBound.HasValue AndAlso nextValue > UpperBound.Value Then
                Throw New UpperBoundException("The counter has reached the upper bound.")
            Else
                CurrentValue = nextValue
            End If
        End If
        Return CurrentValue
    End Function

    ''' <summary>
    ''' Hands out requestedIncrement values in one batch. CurrentValue 5 with Increment 2 and a
    ''' request of 3 returns 7, 9, 11 and stores 11. Unlike IncrementByOne, a value raised to
    ''' LowerBound is not itself returned; the first value is the bound plus one step. A request of
    ''' zero or less returns an empty list and stores the unchanged value.
    ''' </summary>
    Public Overridable Function IncrementBy(ByVal requestedIncrement As Integer) As IEnumerable(Of Integer)
        ' Increment by the provided argument
        If LowerBound.HasValue AndAlso CurrentValue < LowerBound.Value Then
            CurrentValue = LowerBound.Value
        End If

        Dim actualIncrement As Integer = If(Increment.HasValue, Increment.Value, 1)
        Dim nextValue As Integer = CurrentValue
        Dim incrementValues As New List(Of Integer)
        For i = 1 To requestedIncrement
            nextValue += actualIncrement
            ' Throwing here happens before the new value is stored at the end of the loop, so
            ' CurrentValue only holds any lower-bound adjustment. No values from the partly built
            ' batch are kept.
            If UpperBound.HasValue AndAlso nextValue > UpperBound.Value Then
                Throw New UpperBoundException("The counter has reached the upper bound.")
            Else
                incrementValues.Add(nextValue)
            End If
        Next
        CurrentValue = nextValue
        Return incrementValues
    End Function

End Class

Public Class SimpleCounterDocument : Inherits CounterDocument

    Friend Sub New(ByVal document As XDocument)
        MyBase.New(document)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' In this format the root element itself holds the counter attributes.
    ''' </summary>
    Protected Overrides ReadOnly Property CounterElement() As XElement
        Get
            Return Document.Root
        End Get
    End Property

    ''' <summary>
    ''' Gives Nothing when the Digits attribute is missing or unparseable. FormattedValue then pads
    ''' to one digit.
    ''' </summary>
    Public Property Digits As Integer?
        Get
            Dim parsedDigits As Integer = 1
            If Integer.TryParse(Document.Root.@Digits, parsedDigits) Then
                Return parsedDigits
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Integer?)
            If value.HasValue Then
                Document.Root.@Digits = value.Value.ToString()
            Else
                Document.Root.@Digits = Nothing
            End If
        End Set
    End Property

    Public Property Suffix() As String
        Get
            Return Document.Root.@Suffix
        End Get
        Set(ByVal value As String)
            Document.Root.@Suffix = value
        End Set
    End Property

    Public Property Prefix() As String
        Get
            Return Document.Root.@Prefix
        End Get
        Set(ByVal value As String)
            Document.Root.@Prefix = value
        End Set
    End Property

    Public Overrides Function FormattedValue(ByVal value As Integer) As String
        Dim actualDigits As Integer = 1
        If Me.Digits.HasValue Then
            actualDigits = Me.Digits.Value
        End If
        Dim actualSuffix As String = Me.Suffix
        Dim actualPrefix As String = Me.Prefix
        ' Builds a composite format and then applies it. With Prefix "INV-", Digits 4 and no
        ' Suffix, the inner call yields "INV-{0:0000}", so a value of 42 becomes "INV-0042". A
        ' missing prefix or suffix formats as empty text.
        Return String.Format(String.Format("{0}{{0:{1}}}{2}", actualPrefix, New String("0"c, actualDigits), actualSuffix), value)
    End Function

End Class

Public Class LegacyCounterDocument : Inherits CounterDocument

    ''' <summary>
    ''' Holds either an Id or a Name until the lookup succeeds, after which CounterElement replaces
    ''' it with the matched element's Id.
    ''' </summary>
    Private _counterRef As String
    ''' <summary>
    ''' Caches the element chosen by CounterRef. Setting CounterRef clears it so the next access
    ''' searches again.
    ''' </summary>
    Private _counterElement As XElement

    Friend Sub New(ByVal document As XDocument, ByVal counterRef As String)
        MyBase.New(document)
        Me._counterRef = counterRef
    End Sub

    Public Property CounterRef As String
        Get
            Return _counterRef
        End Get

        Set(value As String)
            _counterRef = value
            _counterElement = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Builds a new wrapper for every Counter child on each enumeration. The wrappers compare equal
    ''' by Id, so this still works for matching and set operations.
    ''' </summary>
    Public ReadOnly Property Elements As IEnumerable(Of LegacyCounterElement)
        Get
            Dim counters = Document.Root.Elements(XName.Get("Counter", "http://www.solbelia.com/Schemas/ObveVik/XmlNumberGenerator.1.0.0.xsd"))
            Return counters.Select(Function(e) New LegacyCounterElement(e))
        End Get
    End Property

    Public Property FormatString As String
        Get
            Return CounterElement.@FormatString
        End Get
        Set(value As String)
            CounterElement.@FormatString = value
        End Set
    End Property

    ''' <summary>
    ''' Searches the Counter children by Id first and by Name only when no Id matches, then takes
    ''' the first hit. If nothing matches, the result is Nothing and the search repeats on the next
    ''' access.
    ''' </summary>
    Protected Overrides ReadOnly Property CounterElement() As XElement
        Get
            If (_counterElement Is Nothing) Then
                Dim counters = Document.Root.Elements(XName.Get("Counter", "http://www.solbelia.com/Schemas/ObveVik/XmlNumberGenerator.1.0.0.xsd")).Where(Function(e) e.@Id = _counterRef).Select(Function(e) e)
                If counters.Count = 0 Then
                    counters = Document.Root.Elements(XName.Get("Counter", "http://www.solbelia.com/Schemas/ObveVik/XmlNumberGenerator.1.0.0.xsd")).Where(Function(e) e.@Name = _counterRef).Select(Function(e) e)
                End If
                _counterElement = counters.FirstOrDefault
                If (_counterElement IsNot Nothing) Then
                    _counterRef = _counterElement.@Id
                End If
            End If
            Return _counterElement
        End Get
    End Property

    ''' <summary>
    ''' Uses the selected counter's FormatString attribute as a composite format, so "{0:D5}" with
    ''' 12 yields "00012".
    ''' </summary>
    Public Overrides Function FormattedValue(ByVal value As Integer) As String
        If (CounterElement Is Nothing) Then
            Throw New InvalidOperationException("Referenced counter element not found in xml number generator file.")
        End If
        Return String.Format(CounterElement.@FormatString, value)
    End Function

End Class

Public Class LegacyCounterElement

    Private ReadOnly _element As XElement

    Friend Sub New(ByVal e As XElement)
        _element = e
    End Sub

    Friend ReadOnly Property Element() As XElement
        Get
            Return _element
        End Get
    End Property

    ''' <summary>
    ''' Uses Id as the display name when the Name attribute is absent or empty.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            If String.IsNullOrEmpty(_element.@Name) Then
                Return _element.@Id
            Else
                Return _element.@Name
            End If
        End Get
    End Property

    Public ReadOnly Property Id As String
        Get
            Return _element.@Id
        End Get
    End Property

    ''' <summary>
    ''' Hashing on Id keeps it consistent with Equals, which also compares only Id.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return Id.GetHashCode
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim execiseId = TryCast(obj, LegacyCounterElement)
        If (execiseId Is Nothing) Then
            Return False
        End If
        Return execiseId.Id.Equals(Me.Id)
    End Function

End Class
