Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

''' <summary>
''' Dispatch-only event interface, so COM clients can receive LanguageChanged through late binding.
''' </summary>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface ILocalizableStringResourceEvents
    ''' <summary>
    ''' Occurs when the language has changed.
    ''' </summary>
    Sub LanguageChanged()
End Interface
