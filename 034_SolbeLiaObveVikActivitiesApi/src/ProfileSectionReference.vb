''' <summary>
''' Base class for object representing a section reference.
''' </summary>
Public MustInherit Class ProfileSectionReference
    ''' <summary>
    ''' Only subclasses create references. ToString returns the raw section reference, which may be
    ''' Nothing.
    ''' </summary>
    Protected Sub New(sectionRef As String)
        _sectionRef = sectionRef
    End Sub

    Public ReadOnly Property SectionRef As String
        Get
            Return _sectionRef
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _sectionRef
    End Function

    Private _sectionRef As String
End Class
