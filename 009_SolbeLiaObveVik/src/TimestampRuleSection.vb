' Rule that compares a date read from the selection against a reference time built from Value,
' using the LessThan, GreaterThan or Equals operator. DetermineIfApplies builds the comparer on
' first use and then reuses it. The comparer parses each incoming string with DateFormat and the
' current culture. It compares that date either to a fixed date parsed from Value or, when
' TreatAsTimeSpan is set, to an offset from the current clock. New elements default to LessThan,
' the d.M.yyyy format and Days.
Imports System.Globalization
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.ComparisonHelper
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

''' <summary>
''' Represents a <see cref="TimestampRuleSection"/> and is used as a rule for assigning a <see cref="ProfileSection"/> with Classificaton.
''' </summary>
Public Class TimestampRuleSection
    Inherits NumericRuleSectionBase

    ''' <summary>
    ''' Built once by CreateComparer and reused; it takes the raw string under test and returns the
    ''' rule's verdict.
    ''' </summary>
    Private _comperer As Func(Of String, Boolean)

#Region "Constructor(s)"

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(parent As ClassificationSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(element As XElement)
        MyBase.New(element)
    End Sub

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property IsStatic As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the format in which the time is represented.
    ''' </summary>
    ''' <category>Behavior</category>
    ''' <returns>The format in which the time is represented.</returns>
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property DateFormat As String
        Get
            Return [Property]("DateFormat").CachedValue
        End Get
        Set(ByVal value As String)
            [Property]("DateFormat").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether the <see cref="Value"/> is treated as a time span relative to the current time.
    ''' </summary>
    ''' <category>Behavior</category>
    ''' <returns>true if the value is treated as a time span; otherwise false.</returns>
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property TreatAsTimeSpan As Boolean
        Get
            Return TypedProperty(Of Boolean)("TreatAsTimeSpan").CachedValue
        End Get
        Set(ByVal value As Boolean)
            TypedProperty(Of Boolean)("TreatAsTimeSpan").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the unit of the time span.
    ''' </summary>
    ''' <category>Behavior</category>
    ''' <returns>The unit of the time span.</returns>
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property TimeSpanUnit As TimeSpanUnit
        Get
            Return TypedProperty(Of TimeSpanUnit)("TimeSpanUnit").CachedValue
        End Get
        Set(ByVal value As TimeSpanUnit)
            TypedProperty(Of TimeSpanUnit)("TimeSpanUnit").TypedValue = value
        End Set
    End Property

#End Region

    Protected Overrides Function CreateElement() As XElement
        Dim element = <cw:TimestampRule Id=<%= Guid.NewGuid.ToString %> Operator=<%= NumericRuleOperator.LessThan %> DateFormat="d.M.yyyy" TimeSpanUnit="Days"/>

        Return element
    End Function

    ''' <summary>
    ''' The comparer is created on the first evaluation, so Value, DateFormat, TreatAsTimeSpan,
    ''' TimeSpanUnit and Operator are read at that moment.
    ''' </summary>
    Protected Overrides Function DetermineIfApplies(value As String) As Boolean
        If _comperer Is Nothing Then
            CreateComparer()
        End If
        Return _comperer(value)
    End Function

    Private Sub CreateComparer()
        Dim val = Value

        Dim formatName As String = Me.DateFormat
        ' Trims the input and parses it exactly against DateFormat in the current culture. Any
        ' mismatch yields an empty Date? rather than an exception, which makes the comparisons
        ' below return False.
        Dim parseSafe As Func(Of String, Date?) = Function(v)
                                                      Dim toTest As DateTime
                                                      If DateTime.TryParseExact(v.Trim, formatName, CultureInfo.CurrentCulture, Globalization.DateTimeStyles.None, toTest) Then
                                                          Return toTest
                                                      Else
                                                          Return Nothing
                                                      End If
                                                  End Function
        Dim time As Func(Of Date)
        If Me.TreatAsTimeSpan Then
            Dim interval As Integer
            ' A Value that is not an integer leaves time unset, so the rule never applies.
            If Integer.TryParse(val, interval) Then
                Dim isNegative = interval > 0
                ' A positive Value negates the span, giving a moment before now; a negative Value
                ' gives one after now. For example, Days with Value 7 gives today at midnight
                ' minus 7 days.
                interval = Math.Abs(interval)
                Dim span As TimeSpan
                Dim currentTimeFunc As Func(Of Date) = Function() DateTime.Now

                Select Case TimeSpanUnit
                    ' Years and Months are counted as 365 and 30 days, so 2 Years is 730 days.
                    ' These two and Days measure from today's midnight, while Hours, Minutes and
                    ' Seconds measure from the current instant.
                    Case TimeSpanUnit.Years
                        span = New TimeSpan(interval * 365, 0, 0, 0)
                        currentTimeFunc = Function() DateTime.Now.Date
                    Case TimeSpanUnit.Months
                        span = New TimeSpan(interval * 30, 0, 0, 0)
                        currentTimeFunc = Function() DateTime.Now.Date
                    Case TimeSpanUnit.Days
                        span = New TimeSpan(interval, 0, 0, 0)
                        currentTimeFunc = Function() DateTime.Now.Date
                    Case TimeSpanUnit.Hours
                        span = New TimeSpan(interval, 0, 0)
                    Case TimeSpanUnit.Minutes
                        span = New TimeSpan(0, interval, 0)
                    Case TimeSpanUnit.Seconds
                        span = New TimeSpan(0, 0, interval)
                End Select
                If isNegative Then
                    span = -span
                End If

                ' The current time is read on every call, so a relative reference moves with the
                ' clock while the comparer itself stays cached.
                time = Function() currentTimeFunc() + span
            End If
        Else
            ' Without TreatAsTimeSpan the Value itself must be a date in DateFormat; it is parsed
            ' once and captured.
            Dim val2 = parseSafe(val)
            If (val2.HasValue) Then
                time = Function() val2.Value
            End If
        End If

        ' With no usable reference time, the comparer always returns False.
        If time Is Nothing Then
            _comperer = Function(v) False
            Return
        End If

        Select Case [Operator]
            Case NumericRuleOperator.LessThan
                _comperer = Function(v)
                                Dim d = parseSafe(v)
                                Dim t = time()
                                Return d.HasValue AndAlso d.Value < t
                            End Function
            Case NumericRuleOperator.GreaterThan
                _comperer = Function(v)
                                Dim d = parseSafe(v)
                                Dim t = time()
                                Return d.HasValue AndAlso d.Value > t
                            End Function
            Case NumericRuleOperator.Equals
                _comperer = Function(v)
                                Dim d = parseSafe(v)
                                Dim t = time()
                                ' Equals compares down to the tick. A date-only format parses to
                                ' midnight, so it can match only when the reference also falls
                                ' exactly at midnight, as it does for Years, Months and Days.
                                Return d.HasValue AndAlso d.Value = t
                            End Function
            Case Else
        End Select
    End Sub
End Class

End Namespace
