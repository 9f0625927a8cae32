' Logs in to a WGPDM vault as one workflow step and hands the live connection to later activities
' through the Connection output. Execute reads the user, password, vault, port and data port
' arguments and gets a new connection from Helper.CreateConnection. It calls Login with those
' values and stores the connection only after Login returns. When IsEnabled is false the step
' completes without connecting, so Connection stays unassigned.
Imports System.Activities
Imports System.ComponentModel
Imports System.ComponentModel.Composition
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.SolidWorks.PdmWorkgroup

<ActivityGroup("Interact with WGPDM")>
<CLSCompliant(False)>
Public Class LoginActivity
	Inherits ObveVikActivityBase

	<RequiredArgument>
	<Category("Input")>
	<Description("User")>
	Public Property User As InArgument(Of String)

	<RequiredArgument>
	<Category("Input")>
	<Description("Password")>
	Public Property Password As InArgument(Of String)

	<RequiredArgument>
	<Category("Input")>
	<Description("Vault")>
	Public Property Vault As InArgument(Of String)

	<RequiredArgument>
	<Category("Input")>
	<Description("Port")>
	Public Property Port As InArgument(Of Integer)

	<RequiredArgument>
	<Category("Input")>
	<Description("Data port")>
	Public Property DataPort As InArgument(Of Integer)

	<Category("Output")>
	<Description("Connection")>
	Public Property Connection As OutArgument(Of IPDMWVaultConnection)

	Protected Overrides Sub Execute(context As NativeActivityContext)
		' A cancelled run returns before the base Execute and without calling OnCompleted.
		If (IsCancellationRequested(context)) Then Return
		MyBase.Execute(context)

		If IsEnabled.Get(context) = False Then
			OnCompleted(context)
		Else
			Dim u = User.Get(context)
			Dim p = Password.Get(context)
			Dim v = Vault.Get(context)
			Dim s = Port.Get(context)
			Dim d = DataPort.Get(context)

			Dim con As IPDMWVaultConnection = Global.SolbeLia.SolidWorks.PdmWorkgroup.Helper.CreateConnection()
			' If Login throws, Connection is never set and OnCompleted is skipped.
			con.Login(u, p, v, s, d)
			Connection.Set(context, con)
			OnCompleted(context)
		End If
	End Sub
End Class
