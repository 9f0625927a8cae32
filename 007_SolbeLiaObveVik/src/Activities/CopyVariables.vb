' Copies variable expressions from one variable source to another for each variable section
' defined in the application profile. Both inputs are resolved the same way, with a
' DocumentReference first turned into a row by ToBomRow. The loop walks the profile's section list
' rather than either source, so only ids present in the profile are ever touched. Execution ends
' through OnCompleted unless cancellation was already requested.
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api
Namespace SolbeLia.ObveVik.Activities
<ActivityGroup("Variables")>
Public Class CopyVariables
    Inherits ObveVikActivityBase

    <RequiredArgument(), Category("Input"), Description("Variable source where variables are to be copied from.")>
    Public Property Source As InArgument(Of Api.IVariableSource) = New VisualBasicValue(Of Api.IVariableSource)("Source")

    <RequiredArgument(), Category("Input"), Description("Variable source into which variables are to be copied.")>
    Public Property Target As InArgument(Of Api.IVariableSource) = New VisualBasicValue(Of Api.IVariableSource)("Target")

    ''' <summary>
    ''' Matches an expression made of a double quote, some text, an at sign, some text, a dot, some
    ''' text and a closing double quote. Target expressions of that shape are kept by the copy.
    ''' </summary>
    Private Shared _expressionRegExp As New Text.RegularExpressions.Regex("\"".+\@.+\..+\""",
        Text.RegularExpressions.RegexOptions.Compiled)

    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim implementation = GetObveVik(context)

        If implementation IsNot Nothing AndAlso implementation.IsCancellationRequested Then
            ' Leaves without calling OnCompleted, so a cancelled run does not signal completion
            ' here.
            Exit Sub
        End If

        MyBase.Execute(context)

        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Exit Sub
        End If

        Dim sourceValue = Source.Get(context)
        If sourceValue Is Nothing Then
            Throw New ArgumentException("Failed to copy variables: Source is not defined.")
        End If

        Dim sourceVariables As IVariableSource
        If TypeOf sourceValue Is DocumentReference Then
            sourceVariables = CType(sourceValue, DocumentReference).ToBomRow()
        Else
            sourceVariables = CType(sourceValue, IVariableSource)
        End If

        Dim targetValue = Target.Get(context)
        If targetValue Is Nothing Then
            Throw New ArgumentException("Failed to copy variables: Target is not defined.")
        End If

        Dim targetVariables As IVariableSource
        If TypeOf targetValue Is DocumentReference Then
            targetVariables = CType(targetValue, DocumentReference).ToBomRow()
        Else
            targetVariables = CType(targetValue, IVariableSource)
        End If

        Try
            ' Ids come from the profile sections, and an id missing from either source is skipped
            ' rather than raising an error.
            For Each section As VariableSection In implementation.DocumentManagerMode.Application.Profile.Root.Variables.AllVariables
                Dim sourceVariable = sourceVariables(section.Id)
                If sourceVariable Is Nothing Then
                    Continue For
                End If

                Dim targetVariable = targetVariables(section.Id)
                If targetVariable Is Nothing Then
                    Continue For
                End If

                If targetVariable.Expression = sourceVariable.Expression Then
                    Continue For
                End If

                ' Example: a target with an empty expression gets the source expression, while a
                ' target whose expression matches the quoted pattern keeps its own text. The
                ' source expression is written into the target's Value, not into its Expression.
                If String.IsNullOrEmpty(targetVariable.Expression) OrElse Not _expressionRegExp.IsMatch(targetVariable.Expression) Then
                    targetVariable.Value = sourceVariable.Expression
                End If

            Next
        Catch ex As Exception
            Throw
        End Try

        OnCompleted(context)
    End Sub
End Class
End Namespace
