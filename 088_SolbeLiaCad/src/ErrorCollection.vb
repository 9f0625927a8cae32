' Observable list of Error objects, exposed to COM only through IErrorCollection since no class
' interface is generated.
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.None),
 ComDefaultInterface(GetType(IErrorCollection))>
Public Class ErrorCollection
    Inherits ObservableCollection(Of [Error])
    Implements IErrorCollection
End Class
