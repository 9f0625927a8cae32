' Decides whether a selection's file sits in a configured directory by testing the folder part of
' its full path against DirectoryName. On its first call, AppliesTo builds three pieces and caches
' them: the directory text with environment variables expanded, a function that cuts the folder
' out of a path, and a comparison chosen from Operator. Later calls reuse these pieces.
' OnPropertyChanged discards the test, so the next AppliesTo rebuilds all three from the current
' property values.
Option Strict On
Option Explicit On
Option Infer Off

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Partial Public Class DirectoryRuleSection
        Inherits ClassificationRuleSectionBase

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
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Empty because the rule reads only the selection's path and no parameters.
        ''' </summary>
        Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
            Get
                Return {}
            End Get
        End Property

#Region "Operator"

        <PropertyCategory("Behavior")>
        <IsEditableProperty>
        Public Property DirectoryName As String
            Get
                Return [Property]("DirectoryName").CachedValue
            End Get
            Set(ByVal value As String)
                [Property]("DirectoryName").Value = value
            End Set
        End Property

        <PropertyCategory("Behavior")>
        <IsEditableProperty>
        Public Property [Operator] As DirectoryNameRuleOperator
            Get
                Return MyBase.TypedProperty(Of DirectoryNameRuleOperator)("Operator").CachedValue
            End Get
            Set(value As DirectoryNameRuleOperator)
                MyBase.TypedProperty(Of DirectoryNameRuleOperator)("Operator").TypedValue = value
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
            ' Each new element gets a fresh Guid as its Id; DirectoryName and Operator are not
            ' written here.
            Dim element As XElement = <cw:DirectoryNameRule Id=<%= Guid.NewGuid().ToString() %>/>
            Return element
        End Function

        Public Overrides Function AppliesTo(ByVal selection As ISelection, ByVal logger As ILogger) As Boolean
            If selection Is Nothing Then
                Using New TraceCategory()
                    Trace.TraceWarning("Cannot evaluate rule. Selection is null.")
                End Using
                Return False
            End If

            ' The directory text, the path preparer and the test are built on the first evaluation
            ' and are reused for every later selection until DirectoryName or Operator changes.
            If _testFunc Is Nothing Then
                _directoryName = If(DirectoryName, String.Empty)
                ' Expansion runs only when a percent sign is present, so a plain path passes
                ' through unchanged.
                If _directoryName.Contains("%"c) Then
                    _directoryName = Environment.ExpandEnvironmentVariables(_directoryName)
                End If
                ' A rooted DirectoryName is compared with the full folder path, and a relative one
                ' with the folder path minus its root; for C:\Work\Pumps\a.prt the rooted form
                ' sees C:\Work\Pumps and the relative form sees Work\Pumps.
                If IO.Path.IsPathRooted(_directoryName) Then
                    _prepareValue = Function(s) IO.Path.GetDirectoryName(s)
                Else
                    _prepareValue = Function(s)
                                        s = IO.Path.GetDirectoryName(s)
                                        ' relative path always starts with a backslash
                                        If s.Length > 0 Then
                                            Dim root As String = IO.Path.GetPathRoot(s)
                                            s = s.Substring(root.Length)
                                        End If
                                        Return s
                                    End Function
                End If

                If Me.[Operator] = DirectoryNameRuleOperator.Contains Then
                    ' Like must match the whole folder text, so a Contains pattern needs leading
                    ' and trailing asterisks to find a name in the middle; characters such as ?, #
                    ' and [ also act as wildcards here.
                    If _directoryName.Contains("*") Then
                        _testFunc = Function(x, y) x Like y
                    Else
                        ' Without an asterisk, Contains is a case-insensitive substring search
                        ' under the invariant culture.
                        _testFunc = Function(x, y) x.IndexOf(y, StringComparison.InvariantCultureIgnoreCase) >= 0
                    End If
                Else
                    ' Every operator other than Contains falls back to a case-insensitive prefix
                    ' test under the current culture, so C:\Work matches both C:\Work\Pumps and
                    ' C:\Workshop.
                    _testFunc = Function(x, y) x.StartsWith(y, StringComparison.CurrentCultureIgnoreCase)
                End If

            End If

            Dim value As String = _prepareValue(selection.FullPath)

            ' The prepared folder text is the first argument and DirectoryName the second, which
            ' Like reads as the pattern.
            Return _testFunc(value, _directoryName)
        End Function

        Friend Overrides Sub OnPropertyChanged(prop As ProfileSectionProperty)
            ' An edited DirectoryName or Operator rebuilds the test on the next evaluation.
            _testFunc = Nothing
            MyBase.OnPropertyChanged(prop)
        End Sub

    End Class

End Namespace
