''' <summary>
''' Holds a delegate that proposes a save-as file name per document.
''' </summary>
Public Interface ISaveAsWindowListener

    Property GetProposedFileNameDelegate As GetProposedFileNameForDelegate

    Delegate Function GetProposedFileNameForDelegate(ByVal documentFileName As String) As String

End Interface
