' Looks up a vault variable definition either by name or by numeric id; each call creates a fresh
' variable manager utility from the vault and hands the lookup to it.
Imports System

Imports EPDM.Interop.epdm


Public Class BomHelper

	<CLSCompliant(False)> _
	Public Shared Function GetVariable(vault As IEdmVault11, variableName As String) As IEdmVariable5
		Dim mgr As IEdmVariableMgr6 = vault.CreateUtility (EdmUtility.EdmUtil_VariableMgr)
		Return mgr.GetVariable ((variableName))
	End Function

	<CLSCompliant(False)> _
	Public Shared Function GetVariable(vault As IEdmVault11, variableId As Integer) As IEdmVariable5
		Dim mgr As IEdmVariableMgr6 = vault.CreateUtility(EdmUtility.EdmUtil_VariableMgr)
		Return mgr.GetVariable ((variableId))
	End Function
End Class
