' Adds one search criterion to a list the workflow already holds, and defines the base class for
' activities that work through a vault connection. SearchCriteria copies five input values into a
' new PDMWSearchCriteriaData and appends it to the Criterias list in place, so a search can be
' built by chaining several of these steps over the same list variable. PDMWVaultActivity supplies
' a Vault argument that binds by default to a workflow variable named Vault, plus a helper that
' returns its concrete connection type.
Imports System.Activities
Imports System.ComponentModel
Imports System.ComponentModel.Composition
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.SolidWorks.PdmWorkgroup

<ActivityGroup("Interact with WGPDM")>
<Designer(GetType(SearchCriteriaDesigner))>
<CLSCompliant(False)>
Public Class SearchCriteria
	Inherits ObveVikActivityBase

	''' <summary>
	''' The caller's list object is changed directly rather than copied, and a null list makes the
	''' Add call throw.
	''' </summary>
	<RequiredArgument>
	<Category("Input")>
	<Description("Operation")>
	Public Property Criterias As InArgument(Of List(Of PDMWSearchCriteriaData))

	<RequiredArgument>
	<Category("Input")>
	<Description("Operation")>
	Public Property OperationRef As InArgument(Of Integer)

	<RequiredArgument>
	<Category("Input")>
	<Description("Property type")>
	Public Property PropertyRef As InArgument(Of Integer)

	<RequiredArgument>
	<Category("Input")>
	<Description("Property name")>
	Public Property PropertyName As InArgument(Of String)

	<RequiredArgument>
	<Category("Input")>
	<Description("Condition type")>
	Public Property ConditionRef As InArgument(Of Integer)

	<RequiredArgument>
	<Category("Input")>
	<Description("Property value")>
	Public Property Value As InArgument(Of String)

	Protected Overrides Sub Execute(context As NativeActivityContext)
		If (IsCancellationRequested(context)) Then Return
		MyBase.Execute(context)

		If IsEnabled.Get(context) = False Then
			OnCompleted(context)
		Else
			Dim baseList = Criterias.Get(context)
			Dim criteriaData As New PDMWSearchCriteriaData
			criteriaData.OperationRef = OperationRef.Get(context)
			criteriaData.PropertyRef = PropertyRef.Get(context)
			criteriaData.PropertyName = PropertyName.Get(context)
			criteriaData.ConditionRef = ConditionRef.Get(context)
			criteriaData.Value = Value.Get(context)
			' No check is made for duplicates, so running the step twice with the same inputs adds
			' two equal entries.
			baseList.Add(criteriaData)
			OnCompleted(context)
		End If
	End Sub

End Class

<CLSCompliant(False)>
Public Class PDMWVaultActivity
	Inherits ObveVikActivityBase

	<RequiredArgument>
	<Category("Input")>
	<Description("Vault in which to operate.")>
	Public Property Vault As InArgument(Of IPDMWVaultConnection) =
			New InArgument(Of IPDMWVaultConnection)(New VisualBasicValue(Of IPDMWVaultConnection)("Vault"))

	''' <summary>
	''' TryCast yields Nothing instead of throwing when the connection is some other
	''' IPDMWVaultConnection implementation, so callers must check the result.
	''' </summary>
	Protected Function GetVaultConnection(c As NativeActivityContext) As PDMWVaultConnection
		Return TryCast(Vault.Get(c), PDMWVaultConnection)
	End Function
End Class
