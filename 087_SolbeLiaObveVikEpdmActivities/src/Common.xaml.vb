' Pulls one typed value out of an EPDM command argument. Each subclass fixes, through its
' constructor, which CommandVariableType to look for. Execute finds the first variable of that
' type in the argument's CommandData, converts it with GetValue, and writes Result. It then runs
' UseValue with the value bound as "Value", or completes directly. SelectionFileName yields a
' String and SelectionFileId yields an Integer.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.SolidWorks.PdmEnterprise

Imports SolbeLia.ObveVik.ActivityService.Interfaces
Imports SolbeLia.SolidWorks.PdmEnterprise.Enumerations

<CLSCompliant(False)>
Public MustInherit Class EpdmDataObjectField(Of T)
    Inherits ObveVikActivityBase

    ''' <summary>
    ''' Set only by the constructor; it selects which variable Execute reads from the command data.
    ''' </summary>
    Dim _field As CommandVariableType

    ''' <summary>
    ''' Because the constructor is Friend, only classes in this assembly can derive directly from
    ''' this base.
    ''' </summary>
    Friend Sub New(field As CommandVariableType)
        _field = field
    End Sub

    <RequiredArgument>
    <Category("Input")>
    <Description("Command argument to convert.")>
    Public Property Argument As New InArgument(Of Api.IEpdmCommandArgument) With {.Expression = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Api.IEpdmCommandArgument)("Argument")}

    <Category("Output")>
    <Description("Returns the converted object.")>
    Public Property Result As OutArgument(Of T)

    <Browsable(False)>
    Public Property UseValue As UseFieldValue(Of T)

    ''' <summary>
    ''' Overridable so a subclass can change the conversion. The default uses Convert.ChangeType, so
    ''' for T as Integer a value "42" becomes 42, while a value that cannot be converted throws.
    ''' </summary>
    Protected Overridable Function GetValue(context As NativeActivityContext, variable As CommandVariable) As T
        Return CType(Convert.ChangeType(variable.Value, GetType(T)), T)
    End Function

    Protected Overrides Sub Execute(context As NativeActivityContext)
        MyBase.Execute(context)

        If IsEnabled.Get(context) = False Then
            OnCompleted(context)
        Else
            ' CType requires the argument's runtime type to be CommandData, otherwise the cast
            ' throws.
            Dim data As CommandData = CType(Argument.Get(context), CommandData)
            If data IsNot Nothing Then
                ' Only the first variable of the matching type is used; later variables of the
                ' same type are ignored.
                Dim variable As CommandVariable = (From v In data.Variables Where v.Type = _field Select v).FirstOrDefault()
                If variable IsNot Nothing Then
                    Dim value As T = GetValue(context, variable)
                    Result.Set(context, value)

                    If Me.UseValue IsNot Nothing AndAlso Me.UseValue.Handler IsNot Nothing Then
                        Dim variables = New Dictionary(Of String, Object) From {{"Value", value}}
                        context.ScheduleDelegate(Me.UseValue, variables, AddressOf OnCompleted)
                    Else
                        OnCompleted(context)
                    End If
                Else
                    ' When no variable matches, Result is left unset and the activity completes
                    ' without running the handler.
                    OnCompleted(context)
                End If
            End If
        End If
    End Sub
End Class

Public Class UseFieldValue(Of T)
    Inherits ActivityDelegate

    ''' <summary>
    ''' The property name Value is the key Execute uses when scheduling this delegate.
    ''' </summary>
    Public Property Value As DelegateInArgument(Of T)
End Class

<Api.ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class SelectionFileName
    Inherits EpdmDataObjectField(Of String)

    Public Sub New()
        MyBase.New(CommandVariableType.SelectionFileNames)
    End Sub
End Class

<Api.ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class SelectionFileId
    Inherits EpdmDataObjectField(Of Integer)

    Public Sub New()
        MyBase.New(CommandVariableType.SelectionFileIds)
    End Sub
End Class
