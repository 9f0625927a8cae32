''' <summary>
''' ProfileSectionProxy stores a static delegate that supplies sections, set through Initialize, and
''' each type argument T keeps its own delegate. ProfileSectionPresenter wraps one section of type
''' T. Its Protected constructor means only derived classes create instances. Id and Name return an
''' empty string when the section is Nothing, and Name is overridable.
''' </summary>
Public Class ProfileSectionProxy(Of T As ProfileSection)

    Public Shared Sub Initialize(getSections As Func(Of IEnumerable(Of T)))
        _getSections = getSections
    End Sub

    Private Shared _getSections As Func(Of IEnumerable(Of T))

End Class
Public Class ProfileSectionPresenter(Of T As ProfileSection)

    Protected Sub New(section As T)
        _section = section
    End Sub
    Public ReadOnly Property Id As String
        Get
            If _section Is Nothing Then Return String.Empty
            Return _section.Id
        End Get
    End Property
    Public Overridable ReadOnly Property Name As String
        Get
            If _section Is Nothing Then Return String.Empty
            Return _section.Id
        End Get
    End Property
    Public ReadOnly Property Section As T
        Get
            Return _section
        End Get
    End Property

    Private _section As T


End Class
