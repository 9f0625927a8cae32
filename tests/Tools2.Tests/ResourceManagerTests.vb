Imports System.IO
Imports System.Threading
Imports SolbeLia.Library.Resources
Imports SolbeLia.ResourceManager
Imports Xunit

''' <summary>
''' The resource manager's COM classes as a form of a non-.NET program uses them: the form and its controls are
''' handed over as IForm and IControl.
''' </summary>
Public Class ResourceManagerTests

    Private Class CallerControl
        Implements IControl
        Private ReadOnly _name As String
        Public Sub New(name As String, caption As String, tooltip As String)
            _name = name
            Me.Caption = caption
            Me.Tooltip = tooltip
        End Sub
        Public ReadOnly Property Name As String Implements IControl.Name
            Get
                Return _name
            End Get
        End Property
        Public Property Caption As String Implements IControl.Caption
        Public Property Tooltip As String Implements IControl.Tooltip
    End Class

    Private Class CallerForm
        Implements IForm
        Private ReadOnly _name As String
        Private ReadOnly _controls As IControl()
        Public Sub New(name As String, caption As String, ParamArray controls() As IControl)
            _name = name
            _controls = controls
            Me.Caption = caption
        End Sub
        Public ReadOnly Property Name As String Implements IForm.Name
            Get
                Return _name
            End Get
        End Property
        Public Property Caption As String Implements IForm.Caption
        Public ReadOnly Property Controls As IControl() Implements IForm.Controls
            Get
                Return _controls
            End Get
        End Property
    End Class

    <Fact>
    Public Sub TranslateAFormReadStringsAndSaveTheResources()
        Dim file As String = Path.GetTempFileName()
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources", "Strings.xml"), file, True)
        Try
            Dim resource As New LocalizableStringResource
            resource.Load(file)
            resource.Language = "Deutsch"
            Dim start As New CallerControl("cmdStart", "Start", "Start the export")
            Dim cancel As New CallerControl("cmdCancel", "Cancel", "Stop the export")
            Dim form As New CallerForm("frmExport", "Export", start, cancel)

            resource.TranslateForm(form)

            Assert.Equal("Exportieren", form.Caption)
            Assert.Equal("Starten", start.Caption)
            Assert.Equal("Export starten", start.Tooltip)
            Assert.Equal("Cancel", cancel.Caption)
            Assert.Equal("Export beendet", resource.String("Messages", "Done"))
            Assert.Equal("Datei fehlt", resource.String("Messages", "Missing", "Datei fehlt"))
            resource.Save()

            Dim reloaded As New LocalizableStringResource
            reloaded.Load(file)
            reloaded.Language = "Deutsch"
            Assert.Equal("Datei fehlt", reloaded.String("Messages", "Missing"))
            Dim cancelAgain As New CallerControl("cmdCancel", "Abbrechen?", "")
            reloaded.TranslateForm(New CallerForm("frmExport", "", cancelAgain))
            Assert.Equal("Cancel", cancelAgain.Caption)
            Assert.False(reloaded.HasChanges)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    Private _runs As Integer
    Private ReadOnly _release As New ManualResetEventSlim
    Private ReadOnly _completed As New ManualResetEventSlim
    Private _result As Object

    Private Sub Worker_DoWork(argument As Object, ByRef result As Object)
        Interlocked.Increment(_runs)
        _release.Wait(TimeSpan.FromSeconds(10))
        result = CInt(argument) * 2
    End Sub

    Private Sub Worker_RunWorkerCompleted(result As Object, cancelled As Boolean)
        _result = result
        _completed.Set()
    End Sub

    <Fact>
    Public Sub ABackgroundRunHandsItsResultOnAndIgnoresASecondStart()
        Dim worker As New BackgroundWorkerWrapper
        AddHandler worker.DoWork, AddressOf Worker_DoWork
        AddHandler worker.RunWorkerCompleted, AddressOf Worker_RunWorkerCompleted

        worker.RunWorkerAsync(21)
        worker.RunWorkerAsync(5)
        _release.Set()

        Assert.True(_completed.Wait(TimeSpan.FromSeconds(10)))
        Assert.Equal(1, _runs)
        Assert.Equal(42, _result)
    End Sub

    Private Sub Worker_Fails(argument As Object, ByRef result As Object)
        Throw New IOException("Disk full")
    End Sub

    <Fact>
    Public Sub AFailedRunStillReportsItsCompletion()
        Dim worker As New BackgroundWorkerWrapper
        AddHandler worker.DoWork, AddressOf Worker_Fails
        AddHandler worker.RunWorkerCompleted, AddressOf Worker_RunWorkerCompleted
        _result = "none"

        worker.RunWorkerAsync(1)

        Assert.True(_completed.Wait(TimeSpan.FromSeconds(10)))
        Assert.Null(_result)
    End Sub

End Class
