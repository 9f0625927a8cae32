Imports System.Windows.Interop
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Resources
Imports SolbeLia.Library.Controls
Imports SolbeLia.Library.Debugging
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.ComponentModel
Imports System.Security.Principal
Imports System.Windows
Imports System.Windows.Threading
Imports System.Windows.Controls
Imports System.Management
Imports System.Security.Cryptography
Imports SolbeLia.Library.Common.Utility
Imports System.Linq

Namespace SolbeLia.Library.Application
Partial Public MustInherit Class ApplicationBase
    Inherits ObservableBase(Of IFeed)
    Implements IApplication

    ''' <summary>
    ''' Lazy: nothing is read until enumerated. The base license's product comes first, then one
    ''' name per extension license in the order the collection returns its values.
    ''' </summary>
    Public Iterator Function GetProductNames() As IEnumerable(Of String)
        If _license IsNot Nothing Then
            Yield License.ProductName
        End If

        For Each ExtensionLicense In _extensionLicenses.Values
            Yield ExtensionLicense.ProductName
        Next
    End Function

    ''' <summary>
    ''' Lazy: a task is removed only when the caller reaches it, so stopping early leaves the rest
    ''' queued. A failed dequeue just re-checks the count, and tasks added meanwhile are yielded
    ''' too.
    ''' </summary>
    Private Iterator Function GetQueuedTasks() As IEnumerable(Of Task)
        Do While _taskQueue.Items.Count > 0
            Dim CurrentTask As Task = Nothing
            If _taskQueue.Items.TryDequeue(CurrentTask) Then
                Yield CurrentTask
            End If
        Loop
    End Function
End Class
End Namespace
