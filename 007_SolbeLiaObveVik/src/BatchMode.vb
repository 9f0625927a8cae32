Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A document manager mode that processes the rows of its table one by one (print and batch
    ''' export): the presenter steps through its states, and each row gets its outputs in the target
    ''' directory.
    ''' </summary>
    Public MustInherit Class BatchMode
        Inherits DocumentManagerMode

        Private ReadOnly _projectVariables As New Dictionary(Of String, String)

        Protected Sub New(application As IApplication)
            MyBase.New(application)
        End Sub

        Public MustOverride Function CreatePresenter() As BatchModePresenter

        Public Overrides Sub Activate()
            MyBase.Activate()
            Dim modePresenter = CreatePresenter()
            Presenter = modePresenter
            modePresenter.ChangeState(modePresenter.CreateInitialStatePresenter())
        End Sub

        ''' <summary>
        ''' The id the mode gives a selected row in its batch process.
        ''' </summary>
        Protected Overridable Function SelectedItemId(item As Item) As String
            Return item.Id
        End Function

        ''' <summary>
        ''' The directory the outputs are written to.
        ''' </summary>
        Public Overridable ReadOnly Property TargetDirectory As String
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Keeps the values the user entered for the profile's project variables, so they can be
        ''' written into every processed item.
        ''' </summary>
        Friend Sub CacheProjectVariables()
            _projectVariables.Clear()
            Dim item = SelectedItem
            If item Is Nothing OrElse Profile Is Nothing Then Return
            For Each definition In Profile.Root.Variables.AllVariables
                If Not item.HasVariable(definition.Id) Then Continue For
                _projectVariables(definition.Id) = item.Variable(definition.Id).Value
            Next
        End Sub

        Friend Sub WriteProjectVariables(item As Item)
            For Each pair In _projectVariables
                If item.HasVariable(pair.Key) Then item.Variable(pair.Key).Value = pair.Value
            Next
        End Sub

    End Class

End Namespace
