Imports System.IO
Imports System.Windows.Forms
Imports SolbeLia.Library.Resources
Imports Xunit

Public Class LocalizableStringResourceTests
    Implements IClassFixture(Of XDisplayFixture)

    <Fact>
    Public Sub TranslateFormSetsStoredTextsAndRecordsAMissingControl()
        Dim resource As New LocalizableStringResource
        resource.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources", "Forms.xml"))
        resource.Language = "Finnish"

        Using form As New Form With {.Name = "OrderForm", .Text = "Order"},
              toolTip As New ToolTip
            Dim okButton As New Button With {.Name = "okButton", .Text = "OK"}
            Dim cancelButton As New Button With {.Name = "cancelButton", .Text = "Cancel"}
            form.Controls.Add(okButton)
            form.Controls.Add(cancelButton)

            resource.TranslateForm(New WinFormsForm(form, toolTip))

            Assert.Equal("Tilaus", form.Text)
            Assert.Equal("Hyväksy", okButton.Text)
            Assert.Equal("Tallentaa tilauksen", toolTip.GetToolTip(okButton))
            Assert.Equal("Cancel", cancelButton.Text)
            Assert.True(resource.HasChanges)
        End Using
    End Sub

    <Fact>
    Public Sub SaveAsANewFileWritesTheLoadedAndTheRecordedTexts()
        Dim resource As New LocalizableStringResource
        resource.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources", "Forms.xml"))
        resource.Language = "Finnish"
        Using form As New Form With {.Name = "OrderForm"}, toolTip As New ToolTip
            form.Controls.Add(New Button With {.Name = "cancelButton", .Text = "Cancel"})
            resource.TranslateForm(New WinFormsForm(form, toolTip))
        End Using

        Dim target As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        Try
            resource.SaveAs(target)
            Dim reloaded As New LocalizableStringResource
            reloaded.Load(target)
            reloaded.Language = "Finnish"
            Using form As New Form With {.Name = "OrderForm"}, toolTip As New ToolTip
                Dim okButton As New Button With {.Name = "okButton"}
                Dim cancelButton As New Button With {.Name = "cancelButton", .Text = "Peruuta"}
                form.Controls.Add(okButton)
                form.Controls.Add(cancelButton)
                reloaded.TranslateForm(New WinFormsForm(form, toolTip))
                Assert.Equal("Hyväksy", okButton.Text)
                Assert.Equal("Cancel", cancelButton.Text)
            End Using
        Finally
            File.Delete(target)
        End Try
    End Sub

    <Fact>
    Public Sub TranslateFormBeforeALanguageIsSetThrows()
        Dim resource As New LocalizableStringResource
        Using form As New Form With {.Name = "OrderForm"}, toolTip As New ToolTip
            Assert.Throws(Of LanguageNotSetException)(Sub() resource.TranslateForm(New WinFormsForm(form, toolTip)))
        End Using
    End Sub

End Class
