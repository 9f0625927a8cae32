Imports System.Activities
Imports System.Activities.Expressions
Imports System.Activities.Presentation
Imports System.Activities.Presentation.Model
Imports System.Activities.Presentation.Services
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Activities.Designers
Imports System.Windows

Namespace SolbeLia.ObveVik.Activities

#Region "Custom activities"

    <ActivityGroup("Variables")>
    <Designer("SolbeLia.ObveVik.Activities.UsingVariableDesigner, SolbeLia.ObveVik.Activities")>
    Public Class GetVariableValue(Of T As Structure)
        Inherits ObveVikActivityBase

        <RequiredArgument>
        <Category("Input")>
        <Description("Variable source.")>
        Public Property Source As InArgument(Of Api.IVariableSource) = New VisualBasicValue(Of Api.IVariableSource)("ObveVik")
        <Browsable(False)>
        Public Property GetValue As GetVariableValueDelegate(Of T)
        <RequiredArgument>
        <Category("Input")>
        <Description("Id of variable section in the profile.")>
        Public Property VariableRef As InArgument(Of String)
        <Category("Output")>
        <Description("Returns the value of the variable.")>
        Public Property Value As OutArgument(Of T)
        <Category("Behavior")>
        <Description("Defines which of the variable values to return.")>
        Public Property ValueSource As InArgument(Of VariableValueSource) = New Literal(Of VariableValueSource)(VariableValueSource.CadDocument)

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            ' A disabled activity completes without reading or writing anything.
            If Not Me.IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            Dim element = Source.Get(context)

            If element Is Nothing Then
                Throw New ArgumentException("Variable source is not defined.")
            End If

            Dim varSource As IVariableSource
            ' A document reference is not read directly; its variables are read through the BOM
            ' row it converts to.
            If TypeOf element Is ObveVik.DocumentReference Then
                varSource = CType(element, ObveVik.DocumentReference).ToBomRow()
            Else
                varSource = CType(element, IVariableSource)
            End If

            Dim variable = varSource(VariableRef.Get(context))
            If variable Is Nothing Then
                Dim variableId = VariableRef.Get(context)
                ' The profile lookup only enriches the error message; both branches throw. A
                ' section found here means the variable is defined in the profile but absent from
                ' this source.
                Dim varSection = GetObveVik(context).DocumentManagerMode.Application.Profile.Root.FindChild(Of VariableSection)(variableId)
                If varSection Is Nothing Then
                    Throw New InvalidOperationException($"Variable {VariableRef.Get(context)} not found.")
                Else
                    ' The section's parent is cast to a group section so its display name can
                    ' appear in the message.
                    Dim varGroupSection = DirectCast(varSection.Parent, VariableGroupSection)
                    Throw New InvalidOperationException($"Variable {VariableRef.Get(context)} ({varGroupSection.DisplayName}\{varSection.Name}) not found.")
                End If
            End If

            Dim varValueSource As VariableValueSource? = ValueSource.Get(context)
            Dim varValue As String = variable.Value(varValueSource)
            Dim typedVarValue As T
            ' A Boolean target never reaches the empty-text branch below. For a toggle variable,
            ' the stored text is compared with the configured true and false texts; for any other
            ' variable, the raw text goes straight to Convert.ChangeType.
            If GetType(T) Is GetType(Boolean) Then
                If TypeOf variable.Definition.Type Is ToggleVariableTypeSection Then
                    Dim varType = DirectCast(variable.Definition.Type, ToggleVariableTypeSection)
                    If varValue = varType.TrueValue Then
                        typedVarValue = CType(Convert.ChangeType(True, GetType(T)), T)
                    ElseIf varValue = varType.FalseValue Then
                        typedVarValue = CType(Convert.ChangeType(False, GetType(T)), T)
                    Else
                        typedVarValue = CType(Convert.ChangeType(False, GetType(T)), T)
                    End If
                Else
                    typedVarValue = CType(Convert.ChangeType(varValue, GetType(T)), T)
                End If
            ElseIf String.IsNullOrEmpty(varValue) Then
                ' Empty or missing text yields the default of T, for example 0 for Integer,
                ' instead of a conversion error.
                typedVarValue = Activator.CreateInstance(Of T)()
            Else
                Dim tempVarValue = varValue
                ' The default instance of T is zero for numeric types, so IsNumeric is True
                ' exactly when T is numeric. The "." is swapped for the current culture's decimal
                ' separator because Convert.ChangeType parses with the current culture. For
                ' example, "2.5" becomes "2,5" under a comma culture and parses as 2.5.
                If Information.IsNumeric(Activator.CreateInstance(Of T)()) Then
                    tempVarValue = Replace(tempVarValue, ".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                End If
                typedVarValue = CType(Convert.ChangeType(tempVarValue, GetType(T)), T)
            End If

            ' The output is set before the optional handler runs, so it is available whether or
            ' not a handler is attached. The handler receives the same value.
            Value.Set(context, typedVarValue)

            If GetValue IsNot Nothing AndAlso GetValue.Handler IsNot Nothing Then
                Dim cuInArgs As New Dictionary(Of String, Object)
                cuInArgs("Value") = typedVarValue
                ' Completion is deferred until the handler finishes, through the OnCompleted
                ' callback.
                context.ScheduleDelegate(GetValue, cuInArgs, AddressOf OnCompleted, Nothing)
            Else
                OnCompleted(context)
            End If
        End Sub
    End Class

    <ActivityGroup("Variables")>
    <Designer("SolbeLia.ObveVik.Activities.UsingVariableDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SetVariableValue(Of T As Structure)
        Inherits ObveVikActivityBase

        <RequiredArgument>
        <Category("Input")>
        <Description("Variable source.")>
        Public Property Source As InArgument(Of Api.IVariableSource) = New VisualBasicValue(Of Api.IVariableSource)("ObveVik")
        <Browsable(False)>
        Public Property SetValue As SetVariableValueDelegate(Of T)
        <RequiredArgument>
        <Category("Input")>
        <Description("Id of variable section in the profile.")>
        Public Property VariableRef As InArgument(Of String)
        <Category("Input")>
        <Description("New value of the variable.")>
        Public Property Value As InArgument(Of T)
        <Category("Behavior")>
        <Description("Defines which of the variable values the new value should be set.")>
        Public Property ValueSource As InArgument(Of VariableValueSource) = New Literal(Of VariableValueSource)(VariableValueSource.CadDocument)

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            If Not Me.IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            ' Without a handler, the Value argument is wrapped in the same dictionary shape that a
            ' handler's output has. This lets OnValueCompleted read output("Value") the same way
            ' on both paths.
            If SetValue Is Nothing OrElse SetValue.Handler Is Nothing Then
                Dim valueArgs As New Dictionary(Of String, Object)
                valueArgs("Value") = Value.Get(context)
                OnValueCompleted(context, Nothing, valueArgs)
            Else
                Dim cuInArgs As New Dictionary(Of String, Object)
                ' The handler receives no inputs. The value to store comes from its Value out
                ' argument, which arrives in the callback's output dictionary.
                context.ScheduleDelegate(SetValue, cuInArgs, AddressOf OnValueCompleted, Nothing)
            End If
        End Sub

        Protected Sub OnValueCompleted(context As NativeActivityContext, instance As ActivityInstance, output As IDictionary(Of String, Object))
            ' The source and variable are resolved only after the handler has finished. A handler
            ' therefore runs even when the variable turns out not to exist.
            Dim element = Source.Get(context)

            If element Is Nothing Then
                Throw New ArgumentException("Variable source is not defined.")
            End If

            Dim varSource As IVariableSource
            If TypeOf element Is ObveVik.DocumentReference Then
                varSource = CType(element, ObveVik.DocumentReference).ToBomRow()
            Else
                varSource = CType(element, IVariableSource)
            End If

            Dim variable = varSource(VariableRef.Get(context))
            If variable Is Nothing Then
                Dim variableId = VariableRef.Get(context)
                Dim varSection = GetObveVik(context).DocumentManagerMode.Application.Profile.Root.FindChild(Of VariableSection)(variableId)
                If varSection Is Nothing Then
                    Throw New InvalidOperationException($"Variable {VariableRef.Get(context)} not found.")
                Else
                    Dim varGroupSection = DirectCast(varSection.Parent, VariableGroupSection)
                    Throw New InvalidOperationException($"Variable {VariableRef.Get(context)} ({varGroupSection.DisplayName}\{varSection.Name}) not found.")
                End If
            End If

            Dim cuValue = CType(output("Value"), T)
            Dim varValueSource As VariableValueSource? = ValueSource.Get(context)
            If GetType(T) Is GetType(Boolean) Then
                If TypeOf variable.Definition.Type Is ToggleVariableTypeSection Then
                    Dim varType = DirectCast(variable.Definition.Type, ToggleVariableTypeSection)
                    ' For a toggle variable, the configured true or false text is stored instead
                    ' of "True" or "False".
                    Dim cuBool = CType(Convert.ChangeType(cuValue, GetType(Boolean)), Boolean)
                    If cuBool Then
                        variable.Value(varValueSource) = varType.TrueValue
                    Else
                        variable.Value(varValueSource) = varType.FalseValue
                    End If
                Else
                    variable.Value(varValueSource) = cuValue.ToString()
                End If
            Else
                ' ToString formats with the current culture; for example, 2.5 is stored as "2,5"
                ' under a comma culture.
                variable.Value(varValueSource) = cuValue.ToString()
            End If

            OnCompleted(context)
        End Sub
    End Class

    ''' <summary>
    ''' Gets value from variable, lets user update it and sets back to variable.
    ''' </summary>
    <ActivityGroup("Variables")>
    <Designer("SolbeLia.ObveVik.Activities.UsingVariableDesigner, SolbeLia.ObveVik.Activities")>
    Public Class UpdateVariableValue(Of T As Structure)
        Inherits ObveVikActivityBase

        <RequiredArgument>
        <Category("Input")>
        <Description("Variable source.")>
        Public Property Source As InArgument(Of Api.IVariableSource) = New VisualBasicValue(Of Api.IVariableSource)("ObveVik")
        <Browsable(False)>
        Public Property UpdateValue As UpdateVariableValueDelegate(Of T)
        <RequiredArgument>
        <Category("Input")>
        <Description("Id of variable section in the profile.")>
        Public Property VariableRef As InArgument(Of String)
        <Category("Behavior")>
        <Description("Defines which of the variable values should be updated.")>
        Public Property ValueSource As InArgument(Of VariableValueSource) = New Literal(Of VariableValueSource)(VariableValueSource.CadDocument)

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            If Not Me.IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            Dim element = Source.Get(context)

            If element Is Nothing Then
                Throw New ArgumentException("Variable source is not defined.")
            End If

            Dim varSource As IVariableSource
            If TypeOf element Is ObveVik.DocumentReference Then
                varSource = CType(element, ObveVik.DocumentReference).ToBomRow()
            Else
                varSource = CType(element, IVariableSource)
            End If

            Dim variable = varSource(VariableRef.Get(context))

            ' Unlike getting or setting, a missing variable here completes silently without error.
            If variable IsNot Nothing Then
                Dim varValueSource As VariableValueSource? = ValueSource.Get(context)
                Dim varValue As String = variable.Value(varValueSource)
                Dim typedVarValue As T
                If GetType(T) Is GetType(Boolean) Then
                    If TypeOf variable.Definition.Type Is ToggleVariableTypeSection Then
                        Dim varType = DirectCast(variable.Definition.Type, ToggleVariableTypeSection)
                        If varValue = varType.TrueValue Then
                            typedVarValue = CType(Convert.ChangeType(True, GetType(T)), T)
                        ElseIf varValue = varType.FalseValue Then
                            typedVarValue = CType(Convert.ChangeType(False, GetType(T)), T)
                        Else
                            typedVarValue = CType(Convert.ChangeType(False, GetType(T)), T)
                        End If
                    Else
                        typedVarValue = CType(Convert.ChangeType(varValue, GetType(T)), T)
                    End If
                ElseIf String.IsNullOrEmpty(varValue) Then
                    typedVarValue = Activator.CreateInstance(Of T)()
                Else
                    Dim tempVarValue = varValue
                    If Information.IsNumeric(Activator.CreateInstance(Of T)()) Then
                        tempVarValue = Replace(tempVarValue, ".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                    End If
                    typedVarValue = CType(Convert.ChangeType(tempVarValue, GetType(T)), T)
                End If

                ' Without a handler, the current value is read but nothing is written back.
                If UpdateValue IsNot Nothing AndAlso UpdateValue.Handler IsNot Nothing Then
                    Dim cuInArgs As New Dictionary(Of String, Object)
                    ' The handler receives the current value as CurrentValue and returns the
                    ' edited value through its Value out argument.
                    cuInArgs("CurrentValue") = typedVarValue
                    context.ScheduleDelegate(UpdateValue, cuInArgs, AddressOf OnValueCompleted, Nothing)
                Else
                    OnCompleted(context)
                End If
            Else
                OnCompleted(context)
            End If
        End Sub

        Protected Sub OnValueCompleted(context As NativeActivityContext, instance As ActivityInstance, output As IDictionary(Of String, Object))
            Dim element = Source.Get(context)

            If element Is Nothing Then
                Throw New ArgumentException("Variable source is not defined.")
            End If

            Dim varSource As IVariableSource
            If TypeOf element Is ObveVik.DocumentReference Then
                varSource = CType(element, ObveVik.DocumentReference).ToBomRow()
            Else
                varSource = CType(element, IVariableSource)
            End If

            ' The variable is looked up again after the edit. If it is gone by then, nothing is
            ' written, but the activity still completes.
            Dim variable = varSource(VariableRef.Get(context))
            If variable IsNot Nothing Then
                Dim varValueSource As VariableValueSource? = ValueSource.Get(context)
                Dim cuValue = CType(output("Value"), T)
                If GetType(T) Is GetType(Boolean) Then
                    If TypeOf variable.Definition.Type Is ToggleVariableTypeSection Then
                        Dim varType = DirectCast(variable.Definition.Type, ToggleVariableTypeSection)
                        Dim cuBool = CType(Convert.ChangeType(cuValue, GetType(Boolean)), Boolean)
                        If cuBool Then
                            variable.Value(varValueSource) = varType.TrueValue
                        Else
                            variable.Value(varValueSource) = varType.FalseValue
                        End If
                    Else
                        variable.Value(varValueSource) = cuValue.ToString()
                    End If
                Else
                    variable.Value(varValueSource) = cuValue.ToString()
                End If
            End If

            OnCompleted(context)
        End Sub
    End Class

    ''' <summary>
    ''' The handler receives the value that was read, as an input.
    ''' </summary>
    Public Class GetVariableValueDelegate(Of T)
        Inherits ActivityDelegate

        Public Property Value As DelegateInArgument(Of T)
    End Class

    ''' <summary>
    ''' The handler supplies the value to store, as an output.
    ''' </summary>
    Public Class SetVariableValueDelegate(Of T)
        Inherits ActivityDelegate

        Public Property Value As DelegateOutArgument(Of T)
    End Class

    ''' <summary>
    ''' The handler receives the current value and returns the replacement.
    ''' </summary>
    Public Class UpdateVariableValueDelegate(Of T)
        Inherits ActivityDelegate

        Public Property CurrentValue As DelegateInArgument(Of T)
        Public Property Value As DelegateOutArgument(Of T)
    End Class

    ''' <summary>
    ''' Applies the default value for the variable.
    ''' </summary>
    <ActivityGroup("Variables")>
    Public Class ApplyDefaultValue
        Inherits ObveVikActivityBase

        <RequiredArgument>
        <Category("Input")>
        <Description("Variable into which default value should be applied.")>
        Public Property Variable As New InArgument(Of Api.IVariable)(New VisualBasicValue(Of Api.IVariable)("Variable"))

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            If IsCancellationRequested(context) Or Not Me.IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            ' Any variable that is not a VariableProxy is rejected in the same way as an unset
            ' one.
            Dim cuVariable = TryCast(Me.Variable.Get(context), VariableProxy)
            If cuVariable Is Nothing Then
                Throw New InvalidOperationException("Failed to apply default value: Variable is not set.")
            End If

            cuVariable.ApplyDefaultValue(True)

            OnCompleted(context)
        End Sub
    End Class
#End Region

End Namespace
