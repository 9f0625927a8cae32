Imports System.Threading
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

    Partial Public Class ItemGridPresenter

        Private Sub IItemTable_Update(token As CancellationToken, Optional onCompleted As Action = Nothing) Implements IItemTable.Update
            Update(token, onCompleted).Wait()
        End Sub

    End Class

End Namespace
