' Workflow activities that drive the ObveVik host from a workflow, each reaching it through
' GetObveVik on the shared ObveVikActivityBase. Most Execute overrides follow one order: return
' early if the implementation already reports cancellation, run the base Execute, complete at once
' when IsEnabled is false, otherwise do the work and call OnCompleted. Mode activation and list
' synchronization are handed to the application task queue through EnqueueTask instead of running
' inline. Subroutine lookup and child-activity iteration pass ids to designer-configured delegates
' through ScheduleDelegate, and the completion callback either finishes the activity or continues
' the loop.
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq
Imports Microsoft.VisualBasic.Activities

Namespace SolbeLia.ObveVik.Activities


    <ActivityGroup("Interact with ObveVik")>
    <Designer("SolbeLia.ObveVik.Activities.ActivateModeDesigner, SolbeLia.ObveVik.Activities")>
    Public Class ActivateMode
        Inherits ActivateModeBase

        ''' <summary>
        ''' Backing field for ModeRef; it holds the expression the host evaluates per execution, not
        ''' the id itself.
        ''' </summary>
        Private _ModeRef As InArgument(Of String)

        <RequiredArgument>
        <Category("Input")>
        <DescriptionAttribute("Id of the mode to be activated.")>
        Public Property [ModeRef] As InArgument(Of String)
            Get
                Return _ModeRef
            End Get
            Set

                _ModeRef = Value
            End Set
        End Property

        <Browsable(False)>
        Public Property [BeforeActivatingMode] As ModeHandlerDelegate

        ''' <summary>
        ''' Runs the optional BeforeActivatingMode handler first, so the actual activation always
        ''' happens in OnCompleted, whether that is reached directly or as the delegate's completion
        ''' callback.
        ''' </summary>
        Protected Overrides Sub ActivateMode(context As NativeActivityContext)

            ' Without a configured handler, OnCompleted is called straight away with no activity
            ' instance and no result, which takes the same activation path as after a handler
            ' finishes.
            If BeforeActivatingMode Is Nothing OrElse BeforeActivatingMode.Handler Is Nothing Then

                OnCompleted(context, Nothing, Nothing)
                Return
            End If

            ' ModeHandlerDelegate declares no delegate arguments, so an empty argument dictionary
            ' is passed.
            Dim dic As New Dictionary(Of String, Object)

            context.ScheduleDelegate(BeforeActivatingMode, dic, AddressOf OnCompleted)

        End Sub

        ''' <summary>
        ''' Resolves ModeRef to a ModeSection in the profile, maps its section type to a mode
        ''' descriptor type and queues the activation. An empty id, an unknown id or no matching
        ''' descriptor skips activation, but the base OnCompleted still runs.
        ''' </summary>
        Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance, result As System.Collections.Generic.IDictionary(Of String, Object))

            Dim cw = Me.GetObveVik(context) ' make sure implementation / romote adapter exists
            Dim app = cw.DocumentManagerMode.Application
            Dim modeId As String = ModeRef.Get(context)

            If Not String.IsNullOrEmpty(modeId) Then

                ' Searches only beneath Profile.Root.Modes, so an id that exists elsewhere in the
                ' profile is not found.
                Dim mode = app.Profile.Root.Modes.FindChild(Of ModeSection)(modeId)

                If mode IsNot Nothing Then

                    Dim desiredModeDescriptorType As Type = Nothing

                    ' Select Case True takes the first Case whose TypeOf test holds. For any other
                    ' section type the descriptor type stays Nothing, and the lookup below then
                    ' matches only a descriptor whose ModeType is also Nothing.
                    Select Case True
                        Case TypeOf mode Is UserDefinedModeSection
                            desiredModeDescriptorType = GetType(PropertiesMode)
                        Case TypeOf mode Is CopyModeSection
                            ' Resolved by assembly-qualified name at run time; Type.GetType
                            ' returns Nothing when that type cannot be loaded.
                            desiredModeDescriptorType = Type.GetType("SolbeLia.ObveVik.CopyMode, SolbeLia.ObveVik")
                        Case TypeOf mode Is PrintModeSection
                            desiredModeDescriptorType = GetType(PrintMode)
                    End Select

                    ' Compares ModeType by reference and takes the first descriptor found, or
                    ' Nothing when none matches.
                    Dim modeDescriptor = (From md In app.AvailableModes Where md.ModeType Is desiredModeDescriptorType Select md).FirstOrDefault

                    If modeDescriptor IsNot Nothing Then

                        ' The lambda captures modeDescriptor and mode, and the base OnCompleted
                        ' follows as soon as EnqueueTask returns.
                        app.EnqueueTask(Sub(token)
                                            app.ActivateMode(modeDescriptor, mode)

                                        End Sub, "Activate mode", Nothing, Nothing, False, False)
                    End If

                End If

            End If

            MyBase.OnCompleted(context, activity, result)



        End Sub


    End Class

    ''' <summary>
    ''' Parameterless delegate type for the handler that runs before a mode is activated.
    ''' </summary>
    Public Class ModeHandlerDelegate
        Inherits ActivityDelegate

    End Class

    <ActivityGroup("Interact with ObveVik")>
    <ToolboxBitmap(GetType(ApplyChanges), "Check_32x32.png")>
    Public Class ApplyChanges
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Backing field for VariableSource, set to a default expression in the constructor.
        ''' </summary>
        Private _VariableSource As InArgument(Of Api.IVariableSource)

        Sub New()
            ' Defaults to the expression ObveVik, so the argument needs no binding when the
            ' workflow provides that name.
            VariableSource = New VisualBasicValue(Of Api.IVariableSource)("ObveVik")
        End Sub

        <RequiredArgument>
        <Category("Input")>
        <DescriptionAttribute("Variable source in which pending changes should be applied.")>
        Public Property [VariableSource] As InArgument(Of Api.IVariableSource)
            Get
                Return _VariableSource
            End Get
            Set

                _VariableSource = Value
            End Set
        End Property

        ''' <summary>
        ''' Turns the API-level variable source into an ObveVik.IVariableSource and applies its
        ''' pending changes.
        ''' </summary>
        Protected Overrides Sub Execute(context As NativeActivityContext)

            Dim cw = Me.GetObveVik(context) ' make sure implementation / romote adapter exists
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            ' A disabled activity completes without touching the variable source.
            If Not IsEnabled.Get(context) Then

                OnCompleted(context)
                Return
            End If

            Dim vs = VariableSource.Get(context)

            ' Raised when the argument evaluates to Nothing, for example when the default ObveVik
            ' expression yields no value.
            If vs Is Nothing Then
                Throw New ArgumentException("Variable source is not defined.")
            End If

            Dim source As ObveVik.IVariableSource
            ' A DocumentReference is not used directly; ToBomRow supplies the object whose changes
            ' are applied.
            If TypeOf vs Is DocumentReference Then
                source = CType(vs, DocumentReference).ToBomRow
            Else
                ' Any other API source must also implement ObveVik.IVariableSource, or CType
                ' throws an InvalidCastException.
                source = CType(vs, ObveVik.IVariableSource)
            End If


            source.ApplyChanges()

            MyBase.OnCompleted(context)

        End Sub

    End Class

    <ActivityGroup("Interact with ObveVik")>
    <ToolboxBitmap(GetType(ApplyChanges), "Refresh_32x32.png")>
    Public Class SynchronizeLists
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Queues a cache synchronization that includes document-related lists and completes
        ''' without taking any input argument.
        ''' </summary>
        Protected Overrides Sub Execute(context As NativeActivityContext)

            Dim cw = Me.GetObveVik(context) ' make sure implementation / romote adapter exists
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            If Not IsEnabled.Get(context) Then

                OnCompleted(context)
                Return
            End If

            Dim app = cw.DocumentManagerMode.Application

            ' The cancellation token comes from the task queue when the task runs, not from the
            ' workflow context.
            app.EnqueueTask(Sub(token)

                                app.SynchronizeCache(token, ListSynchronizationMode.IncludeDocumentRelated)
                            End Sub, "Synchronize Lists", Nothing, Nothing, False, False)

            MyBase.OnCompleted(context)

        End Sub


    End Class


    <ActivityGroup("Interact with ObveVik")>
    <ToolboxBitmap(GetType(CancelChanges), "Cancel_32x32.png")>
    Public Class CancelChanges
        Inherits ObveVikActivityBase

        Private _VariableSource As InArgument(Of Api.IVariableSource)

        ''' <summary>
        ''' Defaults to the ObveVik expression, the same as ApplyChanges.
        ''' </summary>
        Sub New()
            VariableSource = New VisualBasicValue(Of Api.IVariableSource)("ObveVik")
        End Sub

        <RequiredArgument>
        <Category("Input")>
        <DescriptionAttribute("Variable source in which pending changes should be cancelled.")>
        Public Property [VariableSource] As InArgument(Of Api.IVariableSource)
            Get
                Return _VariableSource
            End Get
            Set

                _VariableSource = Value
            End Set
        End Property

        ''' <summary>
        ''' Same conversion path as ApplyChanges, but discards the pending changes instead of
        ''' applying them.
        ''' </summary>
        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = Me.GetObveVik(context) ' make sure implementation / remote adapter exists
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            If Not IsEnabled.Get(context) Then

                OnCompleted(context)
                Return
            End If

            Dim vs = VariableSource.Get(context)

            If vs Is Nothing Then
                Throw New ArgumentException("Variable source is not defined.")
            End If

            Dim source As ObveVik.IVariableSource
            ' A DocumentReference is converted through ToBomRow; any other source is cast directly
            ' and must already implement ObveVik.IVariableSource.
            If TypeOf vs Is DocumentReference Then
                source = CType(vs, DocumentReference).ToBomRow
            Else
                source = CType(vs, ObveVik.IVariableSource)
            End If


            source.CancelCanges()

            MyBase.OnCompleted(context)

        End Sub

    End Class

    <ActivityGroup("Interact with ObveVik")>
    Public Class ShowSaveDocumentAsDialog
        Inherits ObveVikActivityBase

        Protected Overrides Sub Execute(context As NativeActivityContext)

            Dim cw = Me.GetObveVik(context) ' make sure implementation / romote adapter exists
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            If Not IsEnabled.Get(context) Then

                OnCompleted(context)
                Return
            End If

            ' When no implementation is available, the dialog is skipped and the activity still
            ' completes.
            If cw IsNot Nothing Then

                cw.ShowSaveDocumentAsDialog()
            End If

            MyBase.OnCompleted(context)

        End Sub

    End Class

    <ActivityGroup("Program Flow")>
    <Designer("SolbeLia.ObveVik.Activities.CallSubroutineDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SubroutineReference
        Inherits ObveVikActivityBase
        ''' <summary>
        ''' Backing field for the id of the subroutine to look up.
        ''' </summary>
        Private _ActivityRef As InArgument(Of String)
        ''' <summary>
        ''' Backing field for the output that receives the resolved subroutine id.
        ''' </summary>
        Private _Result As OutArgument(Of String)


        <RequiredArgument>
        <Category("Input")>
        <DescriptionAttribute("Id of the subroutine activity to be executed.")>
        Public Property [ActivityRef] As InArgument(Of String)
            Get
                Return _ActivityRef
            End Get
            Set

                _ActivityRef = Value
            End Set
        End Property

        <Category("Output")>
        <DescriptionAttribute("Returns the selected subroutine id.")>
        Public Property [Result] As OutArgument(Of String)
            Get
                Return _Result
            End Get
            Set

                _Result = Value
            End Set
        End Property

        <Browsable(False)>
        Public Property [UseReference] As ActivityReferenceDelegate

        ''' <summary>
        ''' Resolves ActivityRef to an ActivitySection anywhere under the profile root, writes its
        ''' Id to Result and then runs UseReference if one is configured.
        ''' </summary>
        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = Me.GetObveVik(context) ' make sure implementation / romote adapter exists
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            If Not IsEnabled.Get(context) Then

                OnCompleted(context)
                Return
            End If

            ' ActivityRef is evaluated here and again for the lookup below; both evaluations have
            ' to give the same id.
            If String.IsNullOrEmpty(ActivityRef.Get(context)) Then

                Throw New InvalidOperationException("ActivityRef is not set.")
            End If

            Dim reference = cw.DocumentManagerMode.Application.Profile.Root.FindChild(Of ActivitySection)(ActivityRef.Get(context))

            If reference Is Nothing Then

                Throw New InvalidOperationException("Failed to get activity definition: activity not found.")
            End If

            ' Result is set before the delegate is scheduled, so it holds the id whether or not a
            ' handler exists.
            Result.Set(context, reference.Id)

            If UseReference IsNot Nothing AndAlso UseReference.Handler IsNot Nothing Then
                Dim dic As New Dictionary(Of String, Object)

                ' Only the ActivityRef argument is filled; the dictionary key matches the delegate
                ' property of that name.
                dic("ActivityRef") = reference.Id

                context.ScheduleDelegate(UseReference, dic, AddressOf OnCompleted)

            Else

                OnCompleted(context)
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Delegate signature shared by SubroutineReference and ForEachChildActivity; the argument
    ''' names here are the dictionary keys those activities use when scheduling.
    ''' </summary>
    Public Class ActivityReferenceDelegate
        Inherits ActivityDelegate
        Public Property [ActivityRef] As DelegateInArgument(Of String)
        Public Property [ParentActivityRef] As DelegateInArgument(Of String)
        Public Property [Level] As DelegateInArgument(Of Integer)
        Public Property [MaxLevel] As DelegateInArgument(Of Integer)
    End Class

    <ActivityGroup("Program Flow")>
    <Designer("SolbeLia.ObveVik.Activities.ForEachChildActivityDesigner, SolbeLia.ObveVik.Activities")>
    Public Class [ForEachChildActivity]
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Implementation variable holding the position in the flattened child list, so iteration
        ''' state survives between delegate completions.
        ''' </summary>
        Private _enumerator As New Variable(Of IEnumerator(Of ActivityInfo))
        Private _ActivityRef As InArgument(Of String)

        <RequiredArgument>
        <Category("Input")>
        <DescriptionAttribute("Id of the activity whose child activites to call.")>
        Public Property [ActivityRef] As InArgument(Of String)
            Get
                Return _ActivityRef
            End Get
            Set

                _ActivityRef = Value
            End Set
        End Property


        <Browsable(False)>
        Public Property [ForEachChild] As ActivityReferenceDelegate

        ''' <summary>
        ''' The enumerator has to be registered as an implementation variable here, or the runtime
        ''' rejects its Get and Set calls during execution.
        ''' </summary>
        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)

            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationVariable(_enumerator)
        End Sub

        ''' <summary>
        ''' Depth-first pre-order walk: each child is added before its own descendants. Level is
        ''' raised before the loop, so direct children get 1. For root R with children A (which has
        ''' child A1) and B, the result is A(1,R), A1(2,A), B(1,R).
        ''' </summary>
        Private Sub GetChildActivityInfos(cw As ObveVikImplementation, activityRef As String, level As Integer, result As List(Of ActivityInfo))

            level = level + 1

            For Each id As String In cw.GetChildActivityRefs(activityRef)

                Dim info = New ActivityInfo With {.Id = id, .ParentId = activityRef, .Level = level}
                result.Add(info)

                GetChildActivityInfos(cw, id, level, result)
            Next

        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)

            MyBase.Execute(context)

            If Not IsEnabled.Get(context) Then

                OnCompleted(context)
                Return
            End If

            Dim cw = Me.GetObveVik(context)

            Dim rootRef As String = ActivityRef.Get(context)
            Dim infos As New List(Of ActivityInfo)


            GetChildActivityInfos(cw, rootRef, 0, infos)

            ' The deepest level found, copied into every entry as TotalLevels; in the example
            ' above it is 2, and with no children it stays 0.
            Dim maxDepth = 0

            If infos.Count > 0 Then
                maxDepth = (From r In infos Order By r.Level Descending Select r.Level).First
            End If

            For Each r In infos
                r.TotalLevels = maxDepth
            Next

            ' The whole tree is collected up front, so children added while the loop runs are not
            ' visited.
            _enumerator.Set(context, infos.GetEnumerator)

            ' Starts the first iteration directly; later iterations are started by the delegate
            ' completion callback.
            InternalExecute(context, Nothing, Nothing)

        End Sub

        ''' <summary>
        ''' Advances to the next child and schedules ForEachChild with itself as the completion
        ''' callback, which forms the loop. It stops when cancellation is requested or the list is
        ''' used up.
        ''' </summary>
        Private Sub InternalExecute(context As NativeActivityContext, activity As ActivityInstance, output As IDictionary(Of String, Object))
            Dim e = _enumerator.Get(context)
            Dim cw = Me.GetObveVik(context)


            If Not cw.CancellationToken.IsCancellationRequested AndAlso e.MoveNext Then

                Dim activityInfo As ActivityInfo = e.Current

                ' Without a handler the activity completes on the first item instead of stepping
                ' through the rest.
                If ForEachChild IsNot Nothing AndAlso ForEachChild.Handler IsNot Nothing Then

                    Dim dic As New Dictionary(Of String, Object)

                    dic.Add("ActivityRef", activityInfo.Id)
                    dic.Add("ParentActivityRef", activityInfo.ParentId)
                    dic.Add("Level", activityInfo.Level)
                    dic.Add("MaxLevel", activityInfo.TotalLevels)

                    context.ScheduleDelegate(ForEachChild, dic, AddressOf InternalExecute)
                Else
                    MyBase.OnCompleted(context, activity)
                End If
            Else
                MyBase.OnCompleted(context, activity)
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Delegate type whose handler receives a single Api.IActivity through its Activity argument.
    ''' </summary>
    Public Class UseActivityDelegate
        Inherits ActivityDelegate
        Public Property [Activity] As DelegateInArgument(Of Api.IActivity)
    End Class

End Namespace
