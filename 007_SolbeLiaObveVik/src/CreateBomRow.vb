Imports System.Activities
Imports System.Activities.Statements

Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api
Imports Microsoft.VisualBasic
Imports System.Activities.XamlIntegration

Namespace SolbeLia.ObveVik

	''' <summary>
	''' Inherits NativeActivity directly rather than ActivityBase. Requires a BomRow and a
	''' ObveVik object on their stacks.
	''' </summary>
	Public Class CreateBomRow
		Inherits NativeActivity

		Protected Overrides Sub Execute(context As NativeActivityContext)

			Dim stacks As New ResourceStacks(context)

			Dim row = stacks.BomRow.Peek

			Dim obveVik = stacks.ObveVik.Peek
			Dim presenter As DocumentManagerModePresenter = obveVik.DocumentManagerMode.Presenter

			presenter.CreateBomRow(row)

		End Sub

	End Class


End Namespace
