' Compares a numeric text value with the rule's Value using Operator. DetermineIfApplies builds a
' comparison function on its first call and keeps it in _comperer for every later call.
' CreateComparer parses Value as an Integer if it can, otherwise as a Double. It captures that
' number in a closure for LessThan, GreaterThan or Equals. Each closure in turn parses the
' candidate text, trying Integer first and Double second.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class NumericRuleSection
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

        ''' <summary>
        ''' Creates a new <see cref="XElement"/> to be added to the DOM
        ''' </summary>
        ''' <remarks>
        ''' Must be implemented in derived classes.
        ''' </remarks>
        Protected Overrides Function CreateElement() As XElement
            ' New rules start with LessThan as their operator and a fresh Guid as Id.
            Return <cw:NumericRule Id=<%= Guid.NewGuid().ToString() %> Operator=<%= NumericRuleOperator.LessThan %>/>
        End Function

        ''' <summary>
        ''' Built once by CreateComparer and then reused; it holds the rule number captured at build
        ''' time, so comparisons reflect Value and Operator as they were then.
        ''' </summary>
        Private _comperer As Func(Of String, Boolean)

        Protected Overrides Function DetermineIfApplies(ByVal value As String) As Boolean
            ' The first call pays for parsing Value; later calls only run the cached function.
            If _comperer Is Nothing Then CreateComparer()
            Return _comperer(value)
        End Function

        Private Sub CreateComparer()
            ' try integer first
            Dim val As String = Value

            Dim i As Integer
            ' Integer parsing is tried first, so 10 is captured as an Integer and 10.5 falls
            ' through to the Double branch; parsing follows the current culture.
            If Integer.TryParse(val, i) Then
                Select Case Me.[Operator]
                    Case NumericRuleOperator.LessThan
                        _comperer = Function(v As String) As Boolean
                                        Dim p As Integer
                                        ' A candidate that is not an Integer is still compared as
                                        ' a Double. With rule 10 and LessThan, the text 7 gives
                                        ' True, 9.5 gives True where a period is the decimal
                                        ' separator, and abc gives False.
                                        If Integer.TryParse(v, p) Then
                                            Return p < i
                                        End If
                                        Dim d As Double
                                        If Double.TryParse(v, d) Then
                                            Return d < i
                                        End If
                                        Return False
                                    End Function
                    Case NumericRuleOperator.GreaterThan
                        _comperer = Function(v As String) As Boolean
                                        Dim p As Integer
                                        If Integer.TryParse(v, p) Then
                                            Return p > i
                                        End If
                                        Dim d As Double
                                        If Double.TryParse(v, d) Then
                                            Return d > i
                                        End If
                                        Return False
                                    End Function
                    Case NumericRuleOperator.Equals
                        _comperer = Function(v As String) As Boolean
                                        Dim p As Integer
                                        If Integer.TryParse(v, p) Then
                                            ' Equals is exact after widening, so with rule 10 the
                                            ' candidate 10.0 matches through the Double path,
                                            ' while 10.0001 does not.
                                            Return p = i
                                        End If
                                        Dim d As Double
                                        If Double.TryParse(v, d) Then
                                            Return d = i
                                        End If
                                        Return False
                                    End Function
                End Select
                ' Return keeps the Double branch from replacing the Integer comparer.
                Return
            End If

            Dim db As Double
            ' Reached when Value is not a whole number, for example 2.5 or 1E3, or is too large
            ' for Integer.
            If [Double].TryParse(val, db) Then
                Select Case Me.[Operator]
                    Case NumericRuleOperator.LessThan
                        _comperer = Function(v As String) As Boolean
                                        Dim p As Integer
                                        If Integer.TryParse(v, p) Then
                                            Return p < db
                                        End If
                                        Dim d As Double
                                        If Double.TryParse(v, d) Then
                                            Return d < db
                                        End If
                                        Return False
                                    End Function
                    Case NumericRuleOperator.GreaterThan
                        _comperer = Function(v As String) As Boolean
                                        Dim p As Integer
                                        If Integer.TryParse(v, p) Then
                                            Return p > db
                                        End If
                                        Dim d As Double
                                        If Double.TryParse(v, d) Then
                                            Return d > db
                                        End If
                                        Return False
                                    End Function
                    Case NumericRuleOperator.Equals
                        _comperer = Function(v As String) As Boolean
                                        Dim p As Integer
                                        If Integer.TryParse(v, p) Then
                                            ' A rule value of 3.0 is captured as a Double, and the
                                            ' candidate 3 still matches because the Integer is
                                            ' widened before the exact comparison.
                                            Return p = db
                                        End If
                                        Dim d As Double
                                        If Double.TryParse(v, d) Then
                                            Return d = db
                                        End If
                                        Return False
                                    End Function
                End Select
                Return
            End If

            ' When Value parses as neither number, including when it is empty, the rule never
            ' applies.
            _comperer = Function(v As String) False
        End Sub

    End Class

End Namespace
