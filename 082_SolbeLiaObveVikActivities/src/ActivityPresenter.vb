''' <summary>
''' Wraps an ActivitySection for display. Id passes through unchanged, and Name joins the section's
''' Type and Name with a slash, so Type "A" and Name "B" give "A/B". The Friend constructor means
''' instances can only be created inside this assembly.
''' </summary>
Public Class ActivityPresenter
    Private _activitySection As ActivitySection

    Friend Sub New(section As ActivitySection)
        _activitySection = section
    End Sub

#Region "Properties"
    Public ReadOnly Property Id() As String
        Get
            Return _activitySection.Id
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return $"{_activitySection.Type}/{_activitySection.Name}"
        End Get
    End Property

    Public ReadOnly Property ActivitySection() As ActivitySection
        Get
            Return _activitySection
        End Get
    End Property
#End Region
End Class
