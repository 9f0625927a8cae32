Imports System.Activities
Imports System.Windows.Threading
Imports SolbeLia.Library.Controls

Namespace SolbeLia.ObveVik.Activities

    ''' <summary>
    ''' What the workflows take from the profile and the application: activities, lists, number
    ''' generators, the profile path, document events and dialogs.
    ''' </summary>
    Partial Public Class ObveVikImplementation

        Private ReadOnly Property Profile As Profile
            Get
                Return _documentManagerMode.Profile
            End Get
        End Property

        Public Function CurrentProfilePath() As String
            Return Profile.FullPath
        End Function

        ''' <summary>
        ''' The workflow of the profile activity; Nothing for an unknown reference.
        ''' </summary>
        Public Function GetActivity(activityRef As String) As Activity
            If Not _documentManagerMode.Activities.ContainsKey(activityRef) Then Return Nothing
            Return _documentManagerMode.Activities(activityRef).Activity
        End Function

        ''' <summary>
        ''' The argument values the profile stores for the activity, by argument name.
        ''' </summary>
        Public Function GetActivityFeatureArguments(activityRef As String) As IDictionary(Of String, Object)
            Dim result As New Dictionary(Of String, Object)
            Dim section = Profile.Root.FindChild(Of ActivitySection)(activityRef)
            If section Is Nothing Then Return result
            For Each argument In section.FindChildren(Of ActivityArgumentSection)()
                If Not String.IsNullOrEmpty(argument.ArgumentName) Then result(argument.ArgumentName) = argument.TypedValue
            Next
            Return result
        End Function

        ''' <summary>
        ''' The ids of the activities directly below the activity in the profile.
        ''' </summary>
        Public Function GetChildActivityRefs(activityRef As String) As IEnumerable(Of String)
            Dim section = Profile.Root.FindChild(Of ActivitySection)(activityRef)
            If section Is Nothing Then Return Enumerable.Empty(Of String)()
            Return section.Children.OfType(Of ActivitySection)().Select(Function(a) a.Id).ToList()
        End Function

        Public Function GetActivityInfoByName(name As String) As ActivityInfo
            Dim section = Profile.Root.FindChildren(Of ActivitySection)().FirstOrDefault(Function(a) String.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase))
            Return CreateActivityInfo(section)
        End Function

        Public Function GetActivityInfoByReference(activityRef As String) As ActivityInfo
            Return CreateActivityInfo(Profile.Root.FindChild(Of ActivitySection)(activityRef))
        End Function

        Private Shared Function CreateActivityInfo(section As ActivitySection) As ActivityInfo
            If section Is Nothing Then Return Nothing
            Return New ActivityInfo With {.Id = section.Id, .Name = section.Name}
        End Function

        ''' <summary>
        ''' The rows of a list of the profile, filtered by the given column values.
        ''' </summary>
        Public Function GetList(listRef As String, getListFilter As Func(Of Dictionary(Of String, String)), displayColumnRef As String) As ListItemsProvider
            Dim lists = Profile.Root.Lists
            Dim section = lists.FindChild(Of ListSection)(listRef)
            If section Is Nothing Then Return Nothing
            Return ListItemsProvider.Create(section, lists, getListFilter, displayColumnRef)
        End Function

        ''' <summary>
        ''' The next number of a number generator of the profile.
        ''' </summary>
        Public Function GetNextNumber(generatorRef As String) As String
            Return Profile.Root.NumberGenerators(generatorRef).CreateGenerator().GetNextNumber()
        End Function

        ''' <summary>
        ''' The row of the mode's active document, in its active configuration.
        ''' </summary>
        Public Function CreateRootRow() As BomRow
            Dim active = _documentManagerMode.ActiveDocument
            If active Is Nothing Then Return Nothing
            Dim reference = _documentManagerMode.DocumentReferences.GetReference(active.FullPath, active.ConfigurationName, Nothing, True)
            Return New BomRow(_documentManagerMode, reference)
        End Function

        Public Sub DisableDocumentEvents()
            _documentManagerMode.Application.DisableDocumentEvents()
        End Sub

        Public Sub EnableDocumentEvents()
            _documentManagerMode.Application.EnableDocumentEvents()
        End Sub

        Public Sub ShowSaveDocumentAsDialog()
            Dim show = _documentManagerMode.Application.ShowSaveDocumentAsDialog
            If show IsNot Nothing Then _documentManagerMode.Dispatcher.Invoke(show)
        End Sub

        ''' <summary>
        ''' Shows the prompt dialog on the mode's thread and waits until it is closed.
        ''' </summary>
        Public Sub ShowPromptDialog(parameters As PromptParameters)
            _documentManagerMode.Dispatcher.Invoke(Sub()
                                                       Dim dialog As New PromptDialog With {.Parameters = parameters}
                                                       dialog.ShowDialog()
                                                   End Sub)
        End Sub

    End Class

End Namespace
