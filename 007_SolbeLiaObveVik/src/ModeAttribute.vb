Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Marks a class as an application mode (as the framework's ModeAttribute does) and names the
    ''' profile section type the mode is configured by.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class ModeAttribute
        Inherits Interfaces.Application.ModeAttribute

        Public Sub New()
        End Sub

        Public Sub New(sectionType As Type)
            Me.SectionType = sectionType
        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property SectionType As Type

        Public ReadOnly Property Name As String

    End Class

End Namespace
