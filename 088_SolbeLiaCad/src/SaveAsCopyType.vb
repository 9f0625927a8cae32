''' <summary>
''' Specifies the action when performing Save As Copy
''' </summary>
Public Enum SaveAsCopyType As Integer

    ''' <summary>
    ''' Saves a copy of the document and continue to work on the existing document
    ''' </summary>
    SaveCopyAndContinue = 0

    ''' <summary>
    ''' Saves a copy of the document and open the copy
    ''' </summary>
    SaveCopyAndOpen = 1

End Enum
