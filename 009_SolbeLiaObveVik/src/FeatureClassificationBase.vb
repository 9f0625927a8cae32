' Base for feature classifications, which take their export-format classification from the parts
' classification in the same classifications section.
Namespace SolbeLia.ObveVik
''' <summary>
''' Base class for feature classifications
''' </summary>
Public MustInherit Class FeatureClassificationBase
    Inherits FixedClassificationSection

    Protected Sub New(element As XElement)
        MyBase.New (element)
    End Sub

    Protected Sub New ()
    End Sub

    Public Overrides ReadOnly Property ClassificationForExportFormats () As ClassificationSectionBase
        Get
            ' Returns the first PartsClassificationSection child of the nearest
            ' ClassificationsSection ancestor, or Nothing when there is none.
            Return Me.FindParent (Of ClassificationsSection) _
                                   ().FindChildren (Of PartsClassificationSection) _
                                (Nothing) _
                               .FirstOrDefault()
        End Get
    End Property
    
End Class
End Namespace
