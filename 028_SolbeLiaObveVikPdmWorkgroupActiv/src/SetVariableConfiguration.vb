' Provides a template activity that reads one vault object from its Item argument and passes it to
' a subclass hook, plus five subclasses built on it. VaultItemActivity.Execute handles
' cancellation and the IsEnabled switch, then calls UseVaultObject with the item and completes.
' The subclasses cast the item to its concrete PDMW type and then set a named property value or
' take, release or reassign ownership. Item binds by default to a workflow variable named Item.
Imports System.Activities
Imports System.ComponentModel
Imports System.ComponentModel.Composition
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.SolidWorks.PdmWorkgroup

<CLSCompliant(False)>
Public MustInherit Class VaultItemActivity(Of T)
	Inherits PDMWVaultActivity

	<RequiredArgument>
	<Category("Input")>
	<Description("Item to use.")>
	Public Property Item As InArgument(Of T) = New InArgument(Of T)(New VisualBasicValue(Of T)("Item"))

	''' <summary>
	''' Execute calls OnCompleted only after this returns, so an exception thrown here ends the step
	''' without completion.
	''' </summary>
	Protected MustOverride Sub UseVaultObject(c As NativeActivityContext, item As T)

	Protected Overrides Sub Execute(context As NativeActivityContext)
		If (IsCancellationRequested(context)) Then Return
		' The disabled path completes without reading Item, so no subclass hook runs.
		MyBase.Execute(context)

		If IsEnabled.Get(context) = False Then
			OnCompleted(context)
		Else
			Dim selectedItem = Me.Item.Get(context)
			UseVaultObject(context, selectedItem)
			OnCompleted(context)
		End If
	End Sub
End Class

<ActivityGroup("Interact with WGPDM")>
Public Class SetConfigurationVariableValue
	Inherits VaultItemActivity(Of IPDMWConfiguration)

	<RequiredArgument>
	<Category("Input")>
	<Description("Property name")>
	Public Property Name As InArgument(Of String)

	<RequiredArgument>
	<Category("Input")>
	<Description("Property value")>
	Public Property Value As InArgument(Of String)

	Protected Overrides Sub UseVaultObject(c As NativeActivityContext, item As IPDMWConfiguration)
		' CType throws InvalidCastException when the configuration is another IPDMWConfiguration
		' implementation. A Nothing item casts to Nothing, so the AddProperty call then fails.
		Dim pdmwItem = CType(item, PDMWConfiguration)
		Dim n = Name.Get(c)
		Dim t = Value.Get(c)
		pdmwItem.AddProperty(n, t)
	End Sub
End Class

<ActivityGroup("Interact with WGPDM")>
Public Class SetModelVariableValue
	Inherits VaultItemActivity(Of IPDMWDocument)

	<RequiredArgument>
	<Category("Input")>
	<Description("Property name")>
	Public Property Name As InArgument(Of String)

	<RequiredArgument>
	<Category("Input")>
	<Description("Property value")>
	Public Property Value As InArgument(Of String)

	Protected Overrides Sub UseVaultObject(c As NativeActivityContext, item As IPDMWDocument)
		' Same cast rule as for configurations: a non-PDMWDocument implementation throws here.
		Dim pdmwItem = CType(item, PDMWDocument)
		Dim n = Name.Get(c)
		Dim t = Value.Get(c)
		pdmwItem.AddProperty(n, t)
	End Sub
End Class

<ActivityGroup("Interact with WGPDM")>
Public Class TakeOwnership
	Inherits VaultItemActivity(Of IPDMWDocument)

	Protected Overrides Sub UseVaultObject(c As NativeActivityContext, item As IPDMWDocument)
		Dim pdmwItem = CType(item, PDMWDocument)
		' Needs no input beyond Item, and the same applies to ReleaseOwnership below.
		pdmwItem.TakeOwnership()
	End Sub
End Class

<ActivityGroup("Interact with WGPDM")>
Public Class ReleaseOwnership
	Inherits VaultItemActivity(Of IPDMWDocument)

	Protected Overrides Sub UseVaultObject(c As NativeActivityContext, item As IPDMWDocument)
		Dim pdmwItem = CType(item, PDMWDocument)
		pdmwItem.ReleaseOwnership()
	End Sub
End Class

<ActivityGroup("Interact with WGPDM")>
Public Class ChangeOwner
	Inherits VaultItemActivity(Of IPDMWDocument)

	<RequiredArgument>
	<Category("Input")>
	<Description("User name")>
	Public Property User As InArgument(Of String)

	Protected Overrides Sub UseVaultObject(c As NativeActivityContext, item As IPDMWDocument)
		Dim pdmwItem = CType(item, PDMWDocument)
		Dim newUser = User.Get(c)
		' The user name is passed on exactly as the argument supplies it.
		pdmwItem.ChangeOwnership(newUser)
	End Sub
End Class
