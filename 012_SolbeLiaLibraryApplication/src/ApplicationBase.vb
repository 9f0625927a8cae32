Imports SolbeLia.Interfaces
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common

Namespace SolbeLia.Library.Application


    Partial Public MustInherit Class ApplicationBase
        Inherits ObservableBase(Of SolbeLia.Interfaces.Application.IFeed)
        Implements SolbeLia.Interfaces.Application.IApplication
        Implements SolbeLia.Interfaces.Application.ILogger

        ''' <summary>
        ''' Enumerates the product names of the application license and of all extension licenses.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Iterator Function GetLicensedProductNames() As IEnumerable(Of String)

            'Application license.
            If Me._license IsNot Nothing Then
                ' Yielded only when the application license exists, and always before any
                ' extension license name.
                Yield Me.License.ProductName
            End If

            'Extension licenses.
            For Each _extensionLicense In Me._extensionLicenses.Values
                ' Extension names follow in the order of the dictionary values; equal product
                ' names are all yielded.
                Yield _extensionLicense.ProductName
            Next

        End Function

        ''' <summary>
        ''' Dequeues all queued tasks.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Iterator Function DequeueTasks() As IEnumerable(Of Task)

            ' Tasks are removed only as the caller enumerates, so tasks queued during enumeration
            ' are also yielded. If TryDequeue finds nothing after the count check, the loop checks
            ' the count again instead of yielding Nothing.
            While Me._taskQueue.jw.Count > 0
                Dim _task As Task = Nothing
                If Me._taskQueue.jw.TryDequeue(_task) Then
                    Yield _task
                End If
            End While

        End Function

    End Class

End Namespace
