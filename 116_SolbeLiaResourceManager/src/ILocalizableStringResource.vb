' Declares the COM contract of the string resource store: loading and saving its file, choosing
' the active language and applying stored texts to a form, plus a dispatch interface for the
' language-change event.
Option Explicit On
Option Strict On
Public Interface ILocalizableStringResource

#Region "Methods"
    Sub Load(ByVal FileName As String)
    Sub Save()
    Sub SaveAs(ByVal FileName As String)
#End Region

#Region "Constuctor & Destructor"

#End Region

#Region "Propertys"
    ReadOnly Property HasChanges() As Boolean
    ReadOnly Property Languages() As String()
    Property Language() As String
    Property DefaultLanguage() As String
#End Region

    Sub TranslateForm(ByVal Form As IForm)

End Interface


<System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface ILocalizableStringResourceEvents
    Sub LanguageChanged()
End Interface
