Imports System.Activities

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A workflow of the profile, ready to run in a document manager mode (the mode runs it with
    ''' RunWorkflowActivity). The subclasses name the hook the workflow belongs to.
    ''' </summary>
    Public MustInherit Class ActivityHelper

        Private ReadOnly _documentManagerMode As DocumentManagerMode
        Private ReadOnly _activity As Activity

        Protected Sub New(documentManagerMode As DocumentManagerMode, activity As Activity)
            _documentManagerMode = documentManagerMode
            _activity = activity
        End Sub

        Public ReadOnly Property DocumentManagerMode As DocumentManagerMode
            Get
                Return _documentManagerMode
            End Get
        End Property

        Public ReadOnly Property Activity As Activity
            Get
                Return _activity
            End Get
        End Property

        ''' <summary>
        ''' The section the workflow was read from; Nothing for a workflow made in code.
        ''' </summary>
        Public Property Section As ActivitySection

    End Class

    ''' <summary>
    ''' A workflow that belongs to no particular hook (command buttons, export pre/post processing,
    ''' shared activities).
    ''' </summary>
    Public Class GenericActivityHelper
        Inherits ActivityHelper

        Friend Sub New(documentManagerMode As DocumentManagerMode, activity As Activity)
            MyBase.New(documentManagerMode, activity)
        End Sub
    End Class

    ''' <summary>
    ''' This subclass and the ones below only forward to the ActivityHelper constructor and add no
    ''' members.
    ''' </summary>
    Public Class CopyActivityHelper
        Inherits ActivityHelper

        Friend Sub New(documentManagerMode As DocumentManagerMode, activity As Activity)
            MyBase.New(documentManagerMode, activity)
        End Sub
    End Class

    Public Class ExportActivityHelper
        Inherits ActivityHelper

        Friend Sub New(documentManagerMode As DocumentManagerMode, activity As Activity)
            MyBase.New(documentManagerMode, activity)
        End Sub
    End Class

    Public Class OnApplyActivityHelper
        Inherits ActivityHelper

        Friend Sub New(documentManagerMode As DocumentManagerMode, activity As Activity)
            MyBase.New(documentManagerMode, activity)
        End Sub
    End Class

    Public Class OnCancelAcitivityHelper
        Inherits ActivityHelper

        Friend Sub New(documentManagerMode As DocumentManagerMode, activity As Activity)
            MyBase.New(documentManagerMode, activity)
        End Sub
    End Class

    Public Class OnCommandAcitivityHelper
        Inherits ActivityHelper

        Friend Sub New(documentManagerMode As DocumentManagerMode, activity As Activity)
            MyBase.New(documentManagerMode, activity)
        End Sub
    End Class

    Public Class OnSelectionChangedAcitivityHelper
        Inherits ActivityHelper

        Friend Sub New(documentManagerMode As DocumentManagerMode, activity As Activity)
            MyBase.New(documentManagerMode, activity)
        End Sub
    End Class

    Public Class OnVariableValueChangedActivityHelper
        Inherits ActivityHelper

        Friend Sub New(documentManagerMode As DocumentManagerMode, activity As Activity)
            MyBase.New(documentManagerMode, activity)
        End Sub
    End Class

    Public Class SubroutineActivityHelper
        Inherits ActivityHelper

        Friend Sub New(documentManagerMode As DocumentManagerMode, activity As Activity)
            MyBase.New(documentManagerMode, activity)
        End Sub
    End Class

    Public Class ValidationActivityHelper
        Inherits ActivityHelper

        Friend Sub New(documentManagerMode As DocumentManagerMode, activity As Activity)
            MyBase.New(documentManagerMode, activity)
        End Sub
    End Class

    Public Class ClassificationActivityHelper
        Inherits ActivityHelper

        Friend Sub New(documentManagerMode As DocumentManagerMode, activity As Activity)
            MyBase.New(documentManagerMode, activity)
        End Sub
    End Class

    Public Class UpdateTableActivityHelper
        Inherits ActivityHelper

        Friend Sub New(documentManagerMode As DocumentManagerMode, activity As Activity)
            MyBase.New(documentManagerMode, activity)
        End Sub
    End Class

    ''' <summary>
    ''' The workflows of a mode's profile by section id. Each workflow is read from its section's
    ''' XAML on first use.
    ''' </summary>
    Public Class ActivityHelperCollection

        Private ReadOnly _mode As DocumentManagerMode
        Private ReadOnly _helpers As New Dictionary(Of String, ActivityHelper)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(mode As DocumentManagerMode)
            _mode = mode
        End Sub

        Private Function FindSection(id As String) As ActivitySection
            If String.IsNullOrEmpty(id) Then Return Nothing
            Dim profile = _mode.Profile
            If profile Is Nothing OrElse profile.Root Is Nothing Then Return Nothing
            Return profile.Root.FindChild(Of ActivitySection)(id)
        End Function

        Public Function ContainsKey(id As String) As Boolean
            Return _helpers.ContainsKey(id) OrElse FindSection(id) IsNot Nothing
        End Function

        ''' <summary>
        ''' The workflow of the activity section with the id, or of the section found by name;
        ''' Nothing when there is none.
        ''' </summary>
        Default Public ReadOnly Property Item(id As String) As ActivityHelper
            Get
                Dim helper As ActivityHelper = Nothing
                If _helpers.TryGetValue(id, helper) Then Return helper
                Dim section = FindSection(id)
                If section Is Nothing Then Return Nothing
                Return GetHelper(section)
            End Get
        End Property

        Public Function GetHelper(section As ActivitySection) As ActivityHelper
            Return GetHelper(Of GenericActivityHelper)(section)
        End Function

        Public Function GetHelper(Of T As ActivityHelper)(sectionRef As String) As T
            Return GetHelper(Of T)(FindSection(sectionRef))
        End Function

        ''' <summary>
        ''' Reads the section's workflow into a helper of type T (made through its
        ''' (DocumentManagerMode, Activity) constructor) and keeps it under the section's id.
        ''' </summary>
        Public Function GetHelper(Of T As ActivityHelper)(section As ActivitySection) As T
            If section Is Nothing Then Return Nothing
            Dim helper As ActivityHelper = Nothing
            If _helpers.TryGetValue(section.Id, helper) AndAlso TypeOf helper Is T Then Return DirectCast(helper, T)

            Dim activity As Activity
            Using reader As New IO.StringReader(section.Implementation)
                activity = XamlIntegration.ActivityXamlServices.Load(reader)
            End Using
            Dim created = DirectCast(Activator.CreateInstance(GetType(T),
                                                               Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic,
                                                               Nothing, New Object() {_mode, activity}, Nothing), T)
            created.Section = section
            _helpers(section.Id) = created
            Return created
        End Function

    End Class

End Namespace
