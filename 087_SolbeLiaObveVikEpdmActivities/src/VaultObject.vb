Imports System.Activities
Imports SolbeLia.SolidWorks.PdmEnterprise
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities

''' <summary>
''' Represents an <see cref="VaultObject">VaultObject</see> object.
''' </summary>
''' <typeparam name="T">Return type.</typeparam>
<CLSCompliant(False)>
Public MustInherit Class VaultObject(Of T)
    Inherits VaultActivity

    #Region "Properties"

    ''' <summary>
    ''' Id of an object to operate on.
    ''' </summary>
    <Category("Input")>
    <OverloadGroup("ObjectId")>
    <Description("Object id.")>
    Public Property ObjectId As New InArgument(Of Integer)(New VisualBasicValue(Of Integer)("ObjectId"))

    ''' <summary>
    ''' The value of the object.
    ''' </summary>
    <Category("Output")>
    <Description("Returns the value of the object.")>
    Public Property Value As OutArgument(Of T)

    #End Region

    #Region "Property References"

    ''' <summary>
    ''' A delegate which takes the object value.
    ''' </summary>
    <Browsable(False)>
    Public Property UseValue As UseValue(Of T)

    #End Region

    #Region "Validate"

    ''' <inheritdoc/>
    Protected Overrides Sub Validate(ByVal metadata As NativeActivityMetadata)
        MyBase.Validate(metadata)
    End Sub

    #End Region


    #Region "Execute Override"

    ''' <summary>
    ''' Execute this activity.
    ''' </summary>
    ''' <param name="context">Native activity context.</param>
    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        ' A cancelled task returns before the base runs. It neither opens the vault nor completes.
        Dim implementation = Me.GetObveVik(context)
        If implementation IsNot Nothing AndAlso implementation.IsCancellationRequested Then
            Return
        End If

        MyBase.Execute(context)

        ' A missing Vault, or a value that is not a VaultConnection, completes the activity
        ' without setting Value.
        Dim connection = TryCast(Me.Vault.Get(context), VaultConnection)
        If connection Is Nothing Then
            ' Do nothing if no vault.
            Me.OnCompleted(context)
            Return
        End If

        ' Get the object id.
        Dim id = Me.ObjectId.Get(context)

        ' Get the object.
        Dim objectValue = Me.GetVaultObject(context, connection, id)

        ' Set the output values.
        Me.Value.Set(context, objectValue)

        ' Value is set before the body is scheduled, so the output and the delegate receive the
        ' same object.
        If Not Me.UseValue Is Nothing AndAlso Not Me.UseValue.Handler Is Nothing Then
            ' For the next fully inline activity.

            ' Create arguments for activity.
            Dim arguments = New Dictionary(Of String, Object)()
            ' ScheduleDelegate binds by name, so this key must equal the UseValue delegate's Value
            ' property name.
            arguments.Add(NameOf(Me.UseValue.Value), objectValue)

            ' Execute activity.
            context.ScheduleDelegate(Me.UseValue, arguments, AddressOf Me.OnCompleted)
        Else
            ' For the compiled activity.

            Me.OnCompleted(context)
        End If
    End Sub

    ''' <summary>
    ''' Get the object value.
    ''' </summary>
    ''' <param name="c">Native activity context.</param>
    ''' <param name="vault">Vault connection.</param>
    ''' <param name="id">Object id.</param>
    ''' <returns>Object value.</returns>
    Protected MustOverride Function GetVaultObject(ByVal c As NativeActivityContext, ByVal vault As VaultConnection, ByVal id As Integer) As T

    ''' <inheritdoc>
    Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
        MyBase.OnCompleted(context, activity)

    End Sub

    #End Region

End Class
