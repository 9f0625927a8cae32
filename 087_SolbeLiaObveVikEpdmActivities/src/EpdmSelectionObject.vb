Imports SolbeLia.SolidWorks.PdmEnterprise
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.ActivityService.Interfaces
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api

''' <summary>
''' Represents an epdm selection object model property.
''' </summary>
''' <typeparam name="ObjectT">Object type returned.</typeparam>
''' <typeparam name="FieldT">Selection property type.</typeparam>
<CLSCompliant(False)>
Public MustInherit Class EpdmSelectionObject(Of ObjectT, FieldT)
    Inherits VaultActivity

    ''' <summary>
    ''' The command variable type this instance reads. It is fixed at construction.
    ''' </summary>
    Private _field As CommandVariableType

    #Region "Constructor"

    ''' <summary>
    ''' Friend means only types in this assembly can derive from this base, because a derived
    ''' constructor must call this one.
    ''' </summary>
    Friend Sub New(ByVal field As CommandVariableType)

        Me._field = field
    End Sub

    #End Region

    #Region "Properties"

    ''' <summary>
    ''' Command argument from which to read field.
    ''' </summary>
    <RequiredArgument>
    <Category("Input")>
    <Description("Command argument whose field to read.")>
    Public Property Argument As New InArgument(Of IEpdmCommandArgument)(New VisualBasicValue(Of IEpdmCommandArgument)("Argument"))

    ''' <summary>
    ''' Property value.
    ''' </summary>
    <Category("Output")>
    <Description("Returns the value of the field.")>
    Public Property Value As OutArgument(Of ObjectT)

    #End Region

    #Region "Property References"

    ''' <summary>
    ''' A delegate which takes the property value.
    ''' </summary>
    <Browsable(False)>
    Public Property UseValue As UseValue(Of ObjectT)

    #End Region

    #Region "Methods"

    Protected Overridable Function GetFieldValue(ByVal context As NativeActivityContext, ByVal variable As CommandVariable) As FieldT
        ' Convert.ChangeType throws when the stored value cannot become FieldT, for example a
        ' non-numeric string read as Integer or Nothing read as a value type.
        Return Convert.ChangeType(variable.Value, GetType(FieldT))
    End Function

    Protected MustOverride Function ConvertToObject(ByVal context As NativeActivityContext, ByVal fieldValue As FieldT, ByVal data As CommandData) As ObjectT

    #End Region

    #Region "Execute Override"

    ''' <summary>
    ''' Execute this activity.
    ''' </summary>
    ''' <param name="context">Native activity context.</param>
    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        MyBase.Execute(context)

        ' DirectCast requires the argument to be a CommandData, so another IEpdmCommandArgument
        ' throws InvalidCastException. A null argument fails on the next line.
        Dim objectData = DirectCast(Me.Argument.Get(context), CommandData)

        Dim variables = objectData.Variables.Where(Function(v)
                                                       Return v.Type = Me._field
                                                   End Function).Select(Function(v) v)

        ' Only the first variable of the matching type is used. Later duplicates are ignored.
        Dim propertyVariable = variables.FirstOrDefault()

        ' With no matching variable the activity completes without setting Value or running the
        ' body.
        If propertyVariable IsNot Nothing Then
            Dim propertyValue = Me.GetFieldValue(context, propertyVariable)

            ' The whole CommandData is passed so a conversion can consult other variables besides
            ' the matched one.
            Dim objectValue = Me.ConvertToObject(context, propertyValue, objectData)

            Me.Value.Set(context, objectValue)

            If Not Me.UseValue Is Nothing AndAlso Not Me.UseValue.Handler Is Nothing Then
                ' For the next fully inline activity.

                ' Create arguments for activity.
                Dim arguments = New Dictionary(Of String, Object)()
                arguments.Add(NameOf(Me.UseValue.Value), objectValue)

                ' Execute activity.
                context.ScheduleDelegate(Me.UseValue, arguments, AddressOf Me.OnCompleted)
            Else
                ' For the compiled activity.

                Me.OnCompleted(context)
            End If
        Else
            ' Do nothing if no variable.
            Me.OnCompleted(context)
        End If

    End Sub

    #End Region
End Class
