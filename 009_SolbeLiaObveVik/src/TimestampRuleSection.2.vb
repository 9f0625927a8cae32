Option Strict On
Option Explicit On
Option Infer Off

Imports System.Globalization
Imports System.Xml.Linq
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class TimestampRuleSection
        Inherits NumericRuleSectionBase

#Region "Constructors"

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(ByVal parent As ClassificationSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(ByVal element As XElement)
            MyBase.New(element)
        End Sub

#End Region

        Public Overrides ReadOnly Property IsStatic As Boolean
            Get
                Return False
            End Get
        End Property

#Region "Property DateFormat"

        <PropertyCategory("Behavior")>
        <IsEditableProperty>
        Public Property DateFormat As String
            Get
                Return [Property]("DateFormat").CachedValue
            End Get
            Set(ByVal value As String)
                [Property]("DateFormat").Value = value
            End Set
        End Property

#End Region

#Region "Property TreatAsTimeSpan"

        <PropertyCategory("Behavior")>
        <IsEditableProperty>
        Public Property TreatAsTimeSpan As Boolean
            Get
                Return MyBase.TypedProperty(Of Boolean)("TreatAsTimeSpan").CachedValue
            End Get
            Set(value As Boolean)
                MyBase.TypedProperty(Of Boolean)("TreatAsTimeSpan").TypedValue = value
            End Set
        End Property

        <PropertyCategory("Behavior")>
        <IsEditableProperty>
        Public Property TimeSpanUnit As TimeSpanUnit
            Get
                Return MyBase.TypedProperty(Of TimeSpanUnit)("TimeSpanUnit").CachedValue
            End Get
            Set(value As TimeSpanUnit)
                MyBase.TypedProperty(Of TimeSpanUnit)("TimeSpanUnit").TypedValue = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Creates a new <see cref="XElement"/> to be added to the DOM
        ''' </summary>
        ''' <remarks>
        ''' Must be implemented in derived classes.
        ''' </remarks>
        Protected Overrides Function CreateElement() As XElement
            Dim element As XElement = <cw:TimestampRule Id=<%= Guid.NewGuid().ToString() %> Operator=<%= NumericRuleOperator.LessThan %> DateFormat="d.M.yyyy" TimeSpanUnit="Days"/>
            Return element
        End Function

        Private _comperer As Func(Of String, Boolean)

        Protected Overrides Function DetermineIfApplies(ByVal value As String) As Boolean
            If _comperer Is Nothing Then CreateComparer()
            Return _comperer(value)
        End Function

        Private Sub CreateComparer()
            Dim getDateTime As Func(Of String, Date?)
            Dim getComparisonTime As Func(Of Date)
            Dim val As String = Value

            Dim format As String = Me.DateFormat

            getDateTime = Function(v As String) As Date?
                              Dim dt As Date
                              If Date.TryParseExact(v.Trim(), format, CultureInfo.CurrentCulture, DateTimeStyles.None, dt) Then
                                  Return dt
                              End If
                              Return Nothing
                          End Function

            getComparisonTime = Nothing

            If TreatAsTimeSpan Then
                Dim delta As Integer
                If Integer.TryParse(val, delta) Then
                    Dim negative As Boolean = delta > 0
                    delta = Math.Abs(delta)

                    Dim timeDelta As TimeSpan
                    Dim getNow As Func(Of Date) = Function() DateTime.Now

                    Select Case TimeSpanUnit
                        Case TimeSpanUnit.Years
                            timeDelta = New TimeSpan(delta * 365, 0, 0, 0)
                            getNow = Function() DateTime.Now.Date
                        Case TimeSpanUnit.Months
                            timeDelta = New TimeSpan(delta * 30, 0, 0, 0)
                            getNow = Function() DateTime.Now.Date
                        Case TimeSpanUnit.Days
                            timeDelta = New TimeSpan(delta, 0, 0, 0)
                            getNow = Function() DateTime.Now.Date
                        Case TimeSpanUnit.Hours
                            timeDelta = New TimeSpan(delta, 0, 0)
                        Case TimeSpanUnit.Minutes
                            timeDelta = New TimeSpan(0, delta, 0)
                        Case TimeSpanUnit.Seconds
                            timeDelta = New TimeSpan(0, 0, delta)
                    End Select

                    If negative Then
                        timeDelta = -timeDelta
                    End If

                    getComparisonTime = Function() getNow() + timeDelta

                End If

            Else
                Dim parsedDate As Date? = getDateTime(val)
                If parsedDate IsNot Nothing Then
                    getComparisonTime = Function() parsedDate.Value
                End If
            End If

            If getComparisonTime Is Nothing Then
                _comperer = Function(v As String) False
                Return
            End If

            Select Case Me.[Operator]
                Case NumericRuleOperator.LessThan
                    _comperer = Function(v As String) As Boolean
                                    Dim parsed As Date? = getDateTime(v)
                                    Dim cmp As Date = getComparisonTime()
                                    Return parsed.HasValue AndAlso parsed.Value < cmp
                                End Function
                Case NumericRuleOperator.GreaterThan
                    _comperer = Function(v As String) As Boolean
                                    Dim parsed As Date? = getDateTime(v)
                                    Dim cmp As Date = getComparisonTime()
                                    Return parsed.HasValue AndAlso parsed.Value > cmp
                                End Function
                Case NumericRuleOperator.Equals
                    _comperer = Function(v As String) As Boolean
                                    Dim parsed As Date? = getDateTime(v)
                                    Dim cmp As Date = getComparisonTime()
                                    Return parsed.HasValue AndAlso parsed.Value = cmp
                                End Function
            End Select
        End Sub

    End Class

End Namespace
