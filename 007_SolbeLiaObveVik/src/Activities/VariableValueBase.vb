' Reads one value of a variable from a variable source, appends it to an optional string builder
' and passes it to an optional child delegate. Execute resolves the source the same way as the
' other variable activities and throws when the id is not found. It picks the value through
' ValueSource, then completes either at once or after the UseValue body finishes.
Imports System.Activities
Imports System.Activities.Expressions
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities

Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
Public Class VariableValueBase
    Inherits ObveVikActivityBase

    <Category("Input"), Description("Variable source."), RequiredArgument()>
    Public Property Source As InArgument(Of Api.IVariableSource) = New VisualBasicValue(Of Api.IVariableSource)("ObveVik")

    ''' <summary>
    ''' Defaults to a workflow variable named StringBuilder, and when that resolves to Nothing the
    ''' append is skipped.
    ''' </summary>
    <Category("Input"), Description("String builder into which the variable value should be appended.")>
    Public Property StringBuilder As InArgument(Of Api.IStringBuilder) = New VisualBasicValue(Of Api.IStringBuilder)("StringBuilder")

    <Browsable(False)>
    Public Property UseValue As VariableValueDelegate

    <Category("Input"), Description("Id of variable section in the profile.")>
    Public Property VariableRef As InArgument(Of String)

    <Category("Behavior")>
    Public Property ValueSource As New InArgument(Of VariableValueSource)() With {.Expression = New Literal(Of VariableValueSource)(VariableValueSource.None)}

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

        Dim sourceValue = Source.Get(context)

        If sourceValue Is Nothing Then
            Throw New ArgumentException("Variable source is not defined.")
        End If

        Dim variables As IVariableSource
        If TypeOf sourceValue Is DocumentReference Then
            variables = CType(sourceValue, DocumentReference).ToBomRow()
        Else
            variables = CType(sourceValue, IVariableSource)
        End If

        Dim proxy = variables(VariableRef.Get(context))

        If proxy Is Nothing Then
            Dim id As String = VariableRef.Get(context)
            ' Used only for the error text, where a found section adds its group display name and
            ' section name.
            Dim section = implementation?.DocumentManagerMode.Application.Profile.Root.FindChild(Of VariableSection)(id)
            If section Is Nothing Then
                Throw New InvalidOperationException($"Variable {VariableRef.Get(context)} not found.")
            Else
                Dim group = CType(section.Parent, VariableGroupSection)

                Throw New InvalidOperationException($"Variable {VariableRef.Get(context)} ({group.DisplayName}\{section.Name}) not found.")
            End If
        End If

        Dim valueKind = Me.ValueSource.Get(context)

        ' The same value is both appended and passed on, so the body sees exactly the text that
        ' was appended.
        Dim value = proxy.Value(valueKind)

        If StringBuilder IsNot Nothing Then
            Dim builder = Me.StringBuilder.Get(context)
            If builder IsNot Nothing Then
                builder.Append(value)
            End If
        End If

        If UseValue?.Handler Is Nothing Then
            OnCompleted(context)
            Exit Sub
        End If

        ' The key matches the Value argument declared by VariableValueDelegate.
        Dim arguments As New Dictionary(Of String, Object) From {{"Value", value}}
        context.ScheduleDelegate(UseValue, arguments, AddressOf OnCompleted, Nothing)
    End Sub

End Class
End Namespace
