Imports SolbeLia.ObveVik

''' <summary>
''' Enumeration that indicates the visibility of section.
''' </summary>
Public Enum ProfileSectionVisibility
    ''' <summary>
    ''' The section is visible.
    ''' </summary>
    Visible

    ''' <summary>
    ''' The user cannot decide the value for this section; techquest will always assign the default value.
    ''' </summary>
    Suppressed

    ''' <summary>
    ''' The section is not visible; techquest will not  assign a value.
    ''' </summary>
    Hidden
End Enum
