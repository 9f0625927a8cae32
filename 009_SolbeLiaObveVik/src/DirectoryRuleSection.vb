Imports SolbeLia.ObveVik.ComparisonHelper
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

''' <summary>
''' Represents a <see cref="DirectoryRuleSection"/> and is used as a rule for assigning a <see cref="ProfileSection"/> with Classificaton.
''' </summary>
Partial Public Class DirectoryRuleSection
    Inherits ClassificationRuleSectionBase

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

    ''' <summary>
    ''' The result depends only on the document path.
    ''' </summary>
    Public Overrides ReadOnly Property IsStatic As Boolean = True

    Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
        Get
            Return {}
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the name of the Directory to check.
    ''' </summary>
    ''' <category>Behavior</category>
    ''' <returns>The name of the Directory to check.</returns>
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property DirectoryName As String
        Get
            Return [Property]("DirectoryName").CachedValue
        End Get
        Set(ByVal value As String)
            [Property]("DirectoryName").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the <see cref="DirectoryNameRuleOperator"/> that defines how the directory name should be evaluated.
    ''' </summary>
    ''' <category>Behavior</category>
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property [Operator] As DirectoryNameRuleOperator
        Get
            Return TypedProperty(Of DirectoryNameRuleOperator)("Operator").CachedValue
        End Get
        Set(ByVal value As DirectoryNameRuleOperator)
            TypedProperty(Of DirectoryNameRuleOperator)("Operator").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Set on the first evaluation together with _prepareValue and _testFunc, and reused for every
    ''' later call until DirectoryName or Operator changes.
    ''' </summary>
    Private _directoryName As String

    Private _prepareValue As Func(Of String, String)

    Private _testFunc As Func(Of String, String, Boolean)
#End Region

#Region "Methods"

    Protected Overrides Function CreateElement() As XElement
        Return <cw:DirectoryNameRule Id=<%= Guid.NewGuid.ToString %>/>
    End Function

    Public Overrides Function AppliesTo(selection As ISelection, logger As ILogger) As Boolean
        If selection Is Nothing Then
            Using New TraceCategory
                Trace.TraceWarning("Cannot evaluate rule. Selection is null.")
            End Using
            Return False
        Else
            If _testFunc Is Nothing Then
                ' Expanded once, when the test is first built.
                _directoryName = If(DirectoryName, String.Empty)
                If _directoryName.Contains("%"c) Then
                    _directoryName = Environment.ExpandEnvironmentVariables(_directoryName)
                End If
                If IO.Path.IsPathRooted(_directoryName) Then
                    ' Only the folder that holds the document is tested, never the file name.
                    _prepareValue = Function(s) IO.Path.GetDirectoryName(s)
                Else
                    _prepareValue = Function(s) As String
                                        s = IO.Path.GetDirectoryName(s)
                                        If s.Length > 0 Then
                                            Dim root = IO.Path.GetPathRoot(s)
                                            s = s.Substring(root.Length)
                                        End If
                                        Return s
                                    End Function
                End If

                If [Operator] = DirectoryNameRuleOperator.Contains Then
                    ' A "*" switches to the VB Like operator. The pattern must match the whole
                    ' folder path, so "*\Archive*" matches any folder path that contains
                    ' "\Archive".
                    If _directoryName.Contains("*"c) Then
                        _testFunc = Function(x, y) x Like y
                    Else
                        ' Without a wildcard, a case-insensitive substring test is used.
                        _testFunc = Function(x, y) x.IndexOf(y, StringComparison.InvariantCultureIgnoreCase) >= 0
                    End If
                Else
                    ' Every operator except Contains is a case-insensitive prefix test. "C:\Data"
                    ' therefore matches "C:\Data\Parts" and also "C:\Database".
                    _testFunc = Function(x, y) x.StartsWith(y, StringComparison.CurrentCultureIgnoreCase)
                End If
            End If


            Dim preparedValue = _prepareValue(selection.FullPath)
            Return _testFunc(preparedValue, _directoryName)
        End If
    End Function

    Friend Overrides Sub OnPropertyChanged(prop As ProfileSectionProperty)
        ' An edited DirectoryName or Operator rebuilds the test on the next evaluation.
        _testFunc = Nothing
        MyBase.OnPropertyChanged(prop)
    End Sub

#End Region

End Class

End Namespace
