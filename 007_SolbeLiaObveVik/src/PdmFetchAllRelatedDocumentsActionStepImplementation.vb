' For each selected item, this code finds the drawing related to the item's file in a PDM vault
' and makes sure a local copy of that drawing exists. Execute first checks the selections. Then,
' for each item, it checks the classification, gets the vault service, view and connection from
' the step's connection section, and looks up the file by the item's full path. If any of these
' checks fails, the user is notified and the whole run ends, so later selections are not
' processed. Only an item whose path lies outside the vault is skipped while the loop continues.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad
Imports System.Windows.Threading

Namespace SolbeLia.ObveVik
	Public Class PdmFetchAllRelatedDocumentsActionStepImplementation
		Inherits PlatformDocumentActionStepImplementation
		Friend Sub New(section As ConnectionDocumentActionStepSection)
			MyBase.New(section)
		End Sub
		
        Friend Overrides Sub Execute(context As CustomActionExecutionContext, token As System.Threading.CancellationToken)
            Dim notifications = context.Mode.Application.Presenter.Notifications

            Dim notify As Action(Of String) = AddressOf notifications.Notify
            Dim dispacher = Dispatcher.CurrentDispatcher

            ' An empty selection is reported once and nothing else runs.
            If Enumerable.Count(context.Selections) = 0 Then
                notify("Failed to fetch documents: no selections.")
                Return
            End If

            ' useful when action steps have a classification
            Dim classification = context.Reference.Classification
            For Each selectedItem As Item In context.Selections

                ' Without a classification every item is processed. Otherwise only items the
                ' classification applies to reach the vault.
                If classification Is Nothing OrElse classification.AppliesTo(selectedItem, Nothing) Then
                    ' The service and every check below are repeated for each matching item, not
                    ' done once before the loop.
                    Dim service = context.Application.GetService(Of IVaultService)()
                    If service Is Nothing Then
                        notify("Failed to fetch documents: no vault service.")
                        Return
                    End If
                    If Not service.IsAvailable Then
                        notify("Failed to fetch documents: no vault service available.")
                        Return
                    End If

                    ' The step's connection section must be a vault section. Any other type makes
                    ' this cast throw InvalidCastException.
                    Dim vault = CType(Section.Connection, EpdmVaultSection)
                    Dim name = vault.VaultName
                    If String.IsNullOrEmpty(name) Then
                        notify("Failed to fetch documents: vault name not set.")
                        Return
                    End If

                    Dim view = service.GetView(name)
                    If view Is Nothing Then
                        notify("Failed to fetch documents: vault view not found.")
                        Return
                    End If

                    Dim path = selectedItem.InternalBomRow.FullPath
                    ' The prefix test ignores case. An item outside the vault is skipped and the
                    ' remaining selections are still processed.
                    If Not path.StartsWith(view.VaultPath, StringComparison.InvariantCultureIgnoreCase) Then
                        Continue For
                    End If

                    ' The auto-login setting, user and password all come from the same vault
                    ' section. The connection is opened and then checked before it is used.
                    Dim connection = service.GetConnection(name, vault.AutoLogin, vault.User, vault.Password)
                    connection.OpenConnection()
                    If Not connection.IsOpen Then
                        notify("Failed to fetch documents: vault connection is not open.")
                        Return
                    End If
                    Dim pdmVault = connection.Vault
                    Dim file As IEpdmFile = Nothing
                    ' A missing file is caught here so that it reaches the null check below, which
                    ' reports it and ends the run.
                    Try
                        file = pdmVault.GetFile(path)
                    Catch ex As SolbeLia.SolidWorks.PdmEnterprise.FileNotFoundException
                    End Try

                    If file Is Nothing Then
                        notify("Failed to fetch documents: could not get file from vault.")
                        Return
                    End If

                    Dim drawing = CType(file, SolbeLia.SolidWorks.PdmEnterprise.File).GetRelatedDrawing(DrawingSearchOption.ExactFileName)
                    ' An item with no related drawing is passed over silently, and the loop moves
                    ' on to the next selection.
                    If drawing IsNot Nothing Then
                        CType(drawing, SolbeLia.SolidWorks.PdmEnterprise.File).EnsureLocalCopy()
                    End If
                End If
            Next
        End Sub

    End Class
End Namespace
