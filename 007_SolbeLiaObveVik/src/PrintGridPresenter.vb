' Prints a list of items and then applies a follow-up update to the same items.
Imports SolbeLia.Library.Common
Imports System.Windows.Forms
Imports SolbeLia.Library.Xml
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik.Settings
Imports SolbeLia.ObveVik.Activities
Imports System.Windows
Namespace SolbeLia.ObveVik

Partial Public Class PrintGridPresenter
    Inherits CheckableTableViewGridPresenter

#Region "Methods"


    Private Async Function PrintAsync(progressPresenter As IProgressPresenter, itemList As IEnumerable(Of Item)) As System.Threading.Tasks.Task
        ' Awaiting the print keeps HardCodedUpdate from starting until printing of every item has
        ' completed.
        Await PrintItemsAsync(progressPresenter, itemList)
        HardCodedUpdate(progressPresenter, itemList)
    End Function


#End Region

End Class
End Namespace
