' Scans every revision number of one COM class from a minimum to a maximum and records which
' revisions exist and which one is the default. The constructor validates and stores the bounds,
' then Initialize asks the subclass's CreateRevision for each number; nothing changes after that,
' so the properties only read the results.
Imports SolbeLia.Interfaces.Application

Public MustInherit Class ComObjectRevisionResolver
    Implements IComObjectRevisionResolver

    Private ReadOnly _availableRevisions As List(Of IComObjectRevision) = New List(Of IComObjectRevision)()
    Private ReadOnly _baseClassId As String
    Private _defaultRevision As IComObjectRevision
    Private _maxRevision As Integer
    Private ReadOnly _minRevision As Integer

    Protected Sub New(baseClassId As String, minRevision As Integer, Optional maxRevision As Integer = 0)
        If String.IsNullOrEmpty(baseClassId) Then Throw New ArgumentException("baseClassId is null or empty.")
        If minRevision <= 0 Then Throw New ArgumentException("minRevision is equal or less than zero.")
        ' A maxRevision of 0 means no upper bound was given and Initialize derives one; otherwise
        ' minRevision 5 with maxRevision 3 is rejected.
        If maxRevision <> 0 AndAlso maxRevision < minRevision Then Throw New ArgumentException("maxRevision is less than minRevision.")
        _baseClassId = baseClassId
        _minRevision = minRevision
        _maxRevision = maxRevision
        ' Initialize runs inside the base constructor, so a subclass's CreateRevision override is
        ' called before the subclass's own constructor body and cannot rely on fields set there.
        Initialize()
    End Sub

    Public ReadOnly Property AvailableRevisions As IEnumerable(Of IComObjectRevision) Implements IComObjectRevisionResolver.AvailableRevisions
        Get
            ' Returns a copy, so callers cannot add to or remove from the internal list.
            Return _availableRevisions.ToArray()
        End Get
    End Property

    Public ReadOnly Property BaseClassId As String Implements IComObjectRevisionResolver.BaseClassId
        Get
            Return _baseClassId
        End Get
    End Property

    Public ReadOnly Property DefaultRevision As IComObjectRevision Implements IComObjectRevisionResolver.DefaultRevision
        Get
            Return _defaultRevision
        End Get
    End Property

    Public ReadOnly Property MaxRevision As Integer Implements IComObjectRevisionResolver.MaxRevision
        Get
            Return _maxRevision
        End Get
    End Property

    Public ReadOnly Property MinRevision As Integer Implements IComObjectRevisionResolver.MinRevision
        Get
            Return _minRevision
        End Get
    End Property

    Private Sub Initialize()
        If _maxRevision = 0 Then
            Dim year As Integer = DateTime.Now.Year
            ' With no maximum given, the upper bound follows the current calendar year, so later
            ' runs may probe more revisions.
            _maxRevision = year - 1990
        End If

        For revision As Integer = _minRevision To _maxRevision
            Dim comObjectRevision As IComObjectRevision = CreateRevision(revision)
            If comObjectRevision.Exists Then _availableRevisions.Add(comObjectRevision)
            ' If several revisions report IsDefault, the highest one wins; the default need not
            ' exist, and it stays Nothing if none is marked.
            If comObjectRevision.IsDefault Then _defaultRevision = comObjectRevision
        Next
    End Sub

    Protected MustOverride Function CreateRevision(revision As Integer) As IComObjectRevision
End Class
