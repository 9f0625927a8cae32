' CallSubroutine runs a subroutine activity, looked up by id through the implementation object,
' and passes arguments to it and results back out through a shared dictionary. Execute stores a
' fresh dictionary in a per-instance variable and lets an optional DefineArguments body fill it.
' OnHandlerCompleted then adds defaults and invokes the subroutine synchronously. It hands a copy
' of the outputs to an optional UseResult body. SetSubroutineArgument and GetSubroutineArgument
' are meant to sit inside those bodies, where each writes or reads one entry of the delegate's
' "Arguments" dictionary. The two template factories run at design time and build matching Set/Get
' sequences from the subroutine's XAML definition.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Drawing
Imports System.Activities.Presentation.Model
Imports System.Activities.Presentation.Services
Imports System.Activities.Presentation
Imports System.IO
Imports System.Activities.Expressions
Imports System.Activities.Presentation.View
Imports System.Windows
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik.Activities
''' <summary>
''' Run order is Execute, then the optional DefineArguments body, then OnHandlerCompleted, which
''' invokes the subroutine, then the optional UseResult body, and finally OnCompleted.
''' </summary>
<ActivityGroupAttribute("Program Flow"), Designer("SolbeLia.ObveVik.Activities.CallSubroutineDesigner, SolbeLia.ObveVik.Activities"), ToolboxBitmap(GetType(CallSubroutine), "Notify_32x32.png")>
Public Class CallSubroutine
    Inherits ObveVikActivityBase

    <RequiredArgument, Category("Input")> <ComponentModel.Description("Id of the subroutine activity to be executed.")>
    Public Property ActivityRef As InArgument(Of String)

    ''' <summary>
    ''' Its body receives the still-empty argument dictionary as "Arguments", and whatever it adds
    ''' becomes the subroutine's inputs.
    ''' </summary>
    <Browsable(False)>
    Public Property DefineArguments As CallSubroutineDelegate

    ''' <summary>
    ''' Its body receives a copy of the subroutine's output arguments as "Arguments".
    ''' </summary>
    <Browsable(False)>
    Public Property UseResult As CallSubroutineDelegate

    ''' <summary>
    ''' The dictionary has to survive from Execute into the OnHandlerCompleted callback, which runs
    ''' after the delegate body has finished. A workflow variable keeps it per running instance,
    ''' where a plain field would be shared by every instance of the activity definition.
    ''' </summary>
    Dim _args As New Variable(Of Dictionary(Of String, Object))

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
        MyBase.CacheMetadata(metadata)

        ' Without this registration the variable is not part of the activity's environment, and
        ' _args.Get/Set would fail at run time.
        metadata.AddImplementationVariable(_args)
    End Sub

    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        MyBase.Execute(context)
        ' When disabled, the subroutine is neither looked up nor run.
        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Exit Sub
        End If

        ' A new dictionary on each execution keeps values from an earlier run out of this one.
        Dim args = New Dictionary(Of String, Object)()
        _args.Set(context, args)

        ' A delegate with no Handler has no body to run, so it counts as absent and control goes
        ' straight to OnHandlerCompleted.
        If DefineArguments IsNot Nothing AndAlso DefineArguments.Handler IsNot Nothing Then
            Dim defArgs = New Dictionary(Of String, Object)()
            ' The key must equal the delegate's argument property name, "Arguments", for the
            ' dictionary to be bound to it.
            defArgs.Add("Arguments", args)
            context.ScheduleDelegate(DefineArguments, defArgs, AddressOf OnHandlerCompleted)
        Else
            ' Called directly with Nothing for instance and output; this method uses neither.
            OnHandlerCompleted(context, Nothing, Nothing)
        End If
    End Sub

    Private Sub OnHandlerCompleted(ByVal context As NativeActivityContext, instance As ActivityInstance, output As IDictionary(Of String, Object))
        Dim implementation = GetObveVik(context)
        Dim reference = Me.ActivityRef.Get(context)
        ' An unknown id ends the activity with InvalidOperationException before anything is
        ' invoked.
        Dim subroutine = implementation.GetActivity(reference)
        If subroutine Is Nothing Then
            Throw New InvalidOperationException("Activity not found: " & Me.ActivityRef.Get(context))
        End If

        ' Same dictionary instance stored in Execute, so it now holds whatever the DefineArguments
        ' body added.
        Dim args = _args.Get(context)
        ' Always set here, replacing any value the body stored under "ObveVik". This is why
        ' the in-argument factory skips IObveVik arguments.
        args("ObveVik") = implementation
        ' Feature arguments act only as defaults. Example: the body set Count=5, the feature
        ' arguments are Count=3 and Name="x", and the subroutine has InArgument(Of Integer) Count
        ' and InArgument(Of String) Name. The dictionary ends as Count=5, Name="x". A value whose
        ' type doesn't fit the argument is silently left out.
        Dim activityFeatureArgs = implementation.GetActivityFeatureArguments(reference)
        If activityFeatureArgs.Count > 0 Then
            ' The cast requires the subroutine to be a DynamicActivity. It is only reached when
            ' feature arguments exist.
            For Each prop In DirectCast(subroutine, DynamicActivity).Properties
                If GetType(InArgument).IsAssignableFrom(prop.Type) Then
                    ' Takes T from InArgument(Of T), which is the type a default must match.
                    Dim argType = prop.Type.GenericTypeArguments.First()
                    If activityFeatureArgs.ContainsKey(prop.Name) AndAlso
                       Not args.ContainsKey(prop.Name) Then

                        Dim value = activityFeatureArgs(prop.Name)
                        If value Is Nothing OrElse argType.IsAssignableFrom(value.GetType()) Then
                            args.Add(prop.Name, value)
                        End If
                    End If
                End If
            Next
        End If

        ' WorkflowInvoker.Invoke runs the subroutine to the end on the current thread, blocking
        ' this activity. It returns the subroutine's output arguments by name.
        Dim wi As New WorkflowInvoker(subroutine)
        Dim cancelled As Boolean = False
        AddHandler wi.InvokeCompleted, Sub(sender As Object, e As InvokeCompletedEventArgs)
                                           cancelled = e.Cancelled
                                       End Sub
        Dim result = wi.Invoke(args)

        ' When cancelled is set, UseResult is skipped and the activity completes.
        If cancelled Then
            OnCompleted(context)
            Exit Sub
        End If

        If UseResult IsNot Nothing AndAlso UseResult.Handler IsNot Nothing Then
            ' Copies the outputs into a Dictionary(Of String, Object), which is the type the
            ' delegate argument declares.
            args = New Dictionary(Of String, Object)()
            For Each pair In result
                args(pair.Key) = pair.Value
            Next
            Dim uaArgs = New Dictionary(Of String, Object)()
            uaArgs("Arguments") = args
            context.ScheduleDelegate(UseResult, uaArgs, AddressOf OnCompleted)
        Else
            OnCompleted(context)
        End If
    End Sub
End Class

''' <summary>
''' Its single argument is named "Arguments", and that name is the key every ScheduleDelegate call
''' in this file uses.
''' </summary>
Public Class CallSubroutineDelegate
    Inherits ActivityDelegate

    Public Property Arguments As DelegateInArgument(Of Dictionary(Of String, Object))
End Class

''' <summary>
''' The body assigns Value, and SetSubroutineArgument reads it back as result("Value") in its
''' completion.
''' </summary>
Public Class SetArgumentDeleagate(Of T)
    Inherits ActivityDelegate

    Public Property Value As DelegateOutArgument(Of T)
End Class

''' <summary>
''' The body receives the value found by GetSubroutineArgument as Value.
''' </summary>
Public Class GetArgumentDeleagate(Of T)
    Inherits ActivityDelegate

    Public Property Value As DelegateInArgument(Of T)
End Class

<ActivityGroupAttribute("Program Flow")>
Public Class SetSubroutineArgument(Of T)
    Inherits ObveVikActivityBase

    ''' <summary>
    ''' Binding Arguments to the VB expression "Arguments" lets the activity, dropped inside a
    ''' CallSubroutineDelegate body, resolve that delegate's argument without manual wiring.
    ''' </summary>
    Public Sub New()
        Me.Arguments = New VisualBasicValue(Of Dictionary(Of String, Object))("Arguments")
    End Sub

    ''' <summary>
    ''' This is the overload SubroutineInArgumentsFactory calls through Activator.CreateInstance,
    ''' passing the subroutine argument's name.
    ''' </summary>
    Public Sub New(argumentName As String)
        Me.Arguments = New VisualBasicValue(Of Dictionary(Of String, Object))("Arguments")
        Me.ArgumentName = New InArgument(Of String)(New Literal(Of String)(argumentName))
        MyBase.DisplayName = "Set " & argumentName
    End Sub

    <RequiredArgument, Category("Input")> <ComponentModel.Description("Arguments to be passed to the called activity.")>
    Public Property Arguments As InArgument(Of Dictionary(Of String, Object))

    <RequiredArgument, Category("Input")> <ComponentModel.Description("Name of the argument.")>
    Public Property ArgumentName As InArgument(Of String)

    <Category("Input")> <ComponentModel.Description("Value of the argument.")>
    Public Property Value As InArgument(Of T)

    <Browsable(False)>
    Public Property SetValue As SetArgumentDeleagate(Of T)

    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim implementation = GetObveVik(context)
        If implementation IsNot Nothing AndAlso implementation.IsCancellationRequested Then
            Exit Sub
        End If

        MyBase.Execute(context)
        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Exit Sub
        End If

        ' With a SetValue body, the stored value is that body's Value out argument, and the Value
        ' input is not read.
        If SetValue IsNot Nothing AndAlso SetValue.Handler IsNot Nothing Then
            Dim args = New Dictionary(Of String, Object)()
            context.ScheduleDelegate(SetValue, args, AddressOf OnCompleted)
        Else
            Dim args = New Dictionary(Of String, Object)()
            ' Wraps Value under the same "Value" key a delegate output would use, so OnCompleted
            ' handles both paths the same way.
            args("Value") = Me.Value.Get(context)
            OnCompleted(context, Nothing, args)
        End If
    End Sub

    Protected Overrides Sub OnCompleted(context As NativeActivityContext, instance As ActivityInstance, result As IDictionary(Of String, Object))
        Dim args = Me.Arguments.Get(context)
        Dim argName = Me.ArgumentName.Get(context)
        ' An empty name stores nothing. The indexer overwrites an existing entry instead of
        ' throwing on a duplicate.
        If Not String.IsNullOrEmpty(argName) Then
            args(argName) = result("Value")
        End If

        MyBase.OnCompleted(context, instance, result)
    End Sub
End Class

<ActivityGroupAttribute("Program Flow")>
Public Class GetSubroutineArgument(Of T)
    Inherits ObveVikActivityBase

    ''' <summary>
    ''' Inside a UseResult body, "Arguments" resolves to the copied output dictionary.
    ''' </summary>
    Public Sub New()
        Me.Arguments = New VisualBasicValue(Of Dictionary(Of String, Object))("Arguments")
    End Sub

    Public Sub New(argumentName As String)
        Me.Arguments = New VisualBasicValue(Of Dictionary(Of String, Object))("Arguments")
        Me.ArgumentName = New InArgument(Of String)(New Literal(Of String)(argumentName))
        MyBase.DisplayName = "Get " & argumentName
    End Sub

    <RequiredArgument, Category("Input")> <ComponentModel.Description("Output arguments returned by the called subroutine activity.")>
    Public Property Arguments As InArgument(Of Dictionary(Of String, Object))

    <RequiredArgument, Category("Input")> <ComponentModel.Description("Name of the argument to get.")>
    Public Property ArgumentName As InArgument(Of String)

    <Category("Outupt")> <ComponentModel.Description("Returns the value of the argument.")>
    Public Property Value As OutArgument(Of T)

    <Browsable(False)>
    Public Property GetValue As GetArgumentDeleagate(Of T)

    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim implementation = GetObveVik(context)
        If implementation IsNot Nothing AndAlso implementation.IsCancellationRequested Then
            Exit Sub
        End If

        MyBase.Execute(context)
        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Exit Sub
        End If

        Dim args = Me.Arguments.Get(context)
        Dim argName = Me.ArgumentName.Get(context)
        If String.IsNullOrEmpty(argName) Then
            Throw New InvalidOperationException("Argument name is not set.")
        End If

        ' A missing name throws rather than leaving Value unset.
        If args.ContainsKey(argName) Then
            Dim argValue = args(argName)
            ' Value is set before the GetValue body is scheduled, so the value is available both
            ' ways.
            Me.Value.Set(context, argValue)
            If GetValue IsNot Nothing AndAlso GetValue.Handler IsNot Nothing Then
                Dim gvArgs = New Dictionary(Of String, Object)()
                gvArgs("Value") = argValue
                context.ScheduleDelegate(GetValue, gvArgs, AddressOf OnCompleted)
            Else
                OnCompleted(context)
            End If
        Else
            Throw New KeyNotFoundException("Output argument with name " & argName & " not found.")
        End If
    End Sub
End Class

''' <summary>
''' Builds, when used on a CallSubroutine designer, a Sequence with one SetSubroutineArgument per
''' input of the referenced subroutine.
''' </summary>
Public Class SubroutineInArgumentsFactory
    Implements IActivityTemplateFactory

    ''' <summary>
    ''' The designers' helper that the profile editor publishes, found by name in the designers'
    ''' assembly (SolbeLia.ObveVik.Activities).
    ''' </summary>
    Friend Shared ReadOnly DesignerHelperType As Type = Type.GetType("SolbeLia.ObveVik.Activities.ActivityDesignerHelper, SolbeLia.ObveVik.Activities")

    ''' <summary>
    ''' Every failed check returns an empty Sequence, so the template always yields an activity.
    ''' </summary>
    Public Function Create(target As DependencyObject) As Activity Implements IActivityTemplateFactory.Create
        Dim seq = New Statements.Sequence()
        ' Implicit conversion; a target that is not an ActivityDesigner raises
        ' InvalidCastException.
        Dim designer As ActivityDesigner = target
        Dim item = designer.ModelItem
        If item.ItemType IsNot GetType(CallSubroutine) Then
            Return seq
        End If

        Dim activityRefProp = item.Properties("ActivityRef")
        If activityRefProp Is Nothing OrElse activityRefProp.Value Is Nothing Then
            Return seq
        End If

        Dim activityRef = DirectCast(activityRefProp.Value.GetCurrentValue(), InArgument(Of String))
        If activityRef IsNot Nothing Then
            ' Only a literal id can be resolved at design time. An expression yields the empty
            ' Sequence.
            Dim useProfile = TryCast(activityRef.Expression, Literal(Of String))
            If useProfile Is Nothing Then
                Return seq
            End If

            Dim profile As ActivitySection = Nothing
            ' The profile is set here only if the callback runs before the check below, which
            ' happens when the helper service is already published.
            designer.Context.Services.Subscribe(DesignerHelperType,
                Sub(serviceType As Type, helper As Object)
                    ' Members are late-bound. Without a mode section the id is searched among the
                    ' root's shared subroutines, otherwise among the mode section's subroutines.
                    Dim modeSection = helper.ModeSection
                    If modeSection Is Nothing Then
                        profile = CType(helper.ActivitySection, ProfileSection).RootSection.SharedActivities.SubRoutine.FindChild(Of ActivitySection)(useProfile.Value)
                    Else
                        profile = CType(modeSection.Activities.SubRoutine, ProfileSection).FindChild(Of ActivitySection)(useProfile.Value)
                    End If
                End Sub)

            If profile IsNot Nothing Then
                Dim dynAct As DynamicActivity
                ' Implementation holds the subroutine's XAML, which is loaded only to read its
                ' argument list.
                Using reader As New StringReader(profile.Implementation)
                    dynAct = System.Activities.XamlIntegration.ActivityXamlServices.Load(reader)
                End Using

                For Each prop In dynAct.Properties
                    If GetType(InArgument).IsAssignableFrom(prop.Type) Then
                        Dim argType = prop.Type.GenericTypeArguments.First()
                        ' IObveVik arguments are skipped because CallSubroutine supplies
                        ' "ObveVik" at run time.
                        If argType IsNot GetType(IObveVik) Then
                            ' Example: InArgument(Of Integer) Count and InArgument(Of IObveVik)
                            ' ObveVik yield a single SetSubroutineArgument(Of Integer) displayed
                            ' as "Set Count".
                            Dim setArg = DirectCast(Activator.CreateInstance(GetType(SetSubroutineArgument(Of )).MakeGenericType(argType), prop.Name), Activity)
                            seq.Activities.Add(setArg)
                        End If
                    End If
                Next
            End If
        End If

        Return seq
    End Function
End Class

''' <summary>
''' Mirrors the in-arguments factory for outputs, emitting one GetSubroutineArgument per OutArgument
''' for use in a UseResult body.
''' </summary>
Public Class SubroutineOutArgumentsFactory
    Implements IActivityTemplateFactory

    Public Function Create(target As DependencyObject) As Activity Implements IActivityTemplateFactory.Create
        Dim seq = New Statements.Sequence()
        Dim designer As ActivityDesigner = target
        Dim item = designer.ModelItem
        If item.ItemType IsNot GetType(CallSubroutine) Then
            Return seq
        End If

        Dim activityRefProp = item.Properties("ActivityRef")
        If activityRefProp Is Nothing OrElse activityRefProp.Value Is Nothing Then
            Return seq
        End If

        Dim activityRef = DirectCast(activityRefProp.Value.GetCurrentValue(), InArgument(Of String))
        If activityRef IsNot Nothing Then
            Dim useProfile = TryCast(activityRef.Expression, Literal(Of String))
            If useProfile Is Nothing Then
                Return seq
            End If

            Dim profile As ActivitySection = Nothing
            ' Unlike the in-arguments factory, this searches only when a mode section exists, and
            ' it searches ModeSection.Activities rather than its SubRoutine section.
            designer.Context.Services.Subscribe(SubroutineInArgumentsFactory.DesignerHelperType,
                Sub(serviceType As Type, helper As Object)
                    If helper.ModeSection IsNot Nothing Then
                        profile = CType(helper.ModeSection.Activities, ProfileSection).FindChild(Of ActivitySection)(useProfile.Value)
                    End If
                End Sub)

            If profile IsNot Nothing Then
                Dim dynAct As DynamicActivity
                Using reader As New StringReader(profile.Implementation)
                    dynAct = System.Activities.XamlIntegration.ActivityXamlServices.Load(reader)
                End Using

                For Each prop In dynAct.Properties
                    ' No IObveVik filter here; every out argument gets a Get activity.
                    If GetType(OutArgument).IsAssignableFrom(prop.Type) Then
                        Dim argType = prop.Type.GenericTypeArguments.First()
                        Dim setArg = DirectCast(Activator.CreateInstance(GetType(GetSubroutineArgument(Of )).MakeGenericType(argType), prop.Name), Activity)
                        seq.Activities.Add(setArg)
                    End If
                Next
            End If
        End If

        Return seq
    End Function
End Class
End Namespace
