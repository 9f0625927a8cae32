' Backs the dialog that adds a new list sheet to an Excel workbook. It collects the existing sheet
' names, proposes an unused list name, and holds the user's inputs. On OK it validates them,
' builds the sheet and stores the inputs as defaults. OkCommand and CancelCommand each call back
' into Close with a dialog result, and Closed is raised only on Cancel or after a valid OK, so an
' invalid OK leaves the dialog open.
Imports System.Text

Imports Microsoft.Office.Interop

Public Class AddNewListDialogPresenter
	Inherits PresenterBase

	Private _workbook As Excel.Workbook
	Private _sheetNames As List(Of String) = New List(Of String)()
	Private _listName As String
	''' <summary>
	''' Kept as raw text so whatever the user typed can be held and reported by Validate; it is
	''' parsed only after validation succeeds.
	''' </summary>
	Private _itemCount As String
	Private _addListBox As Boolean
	''' <summary>
	''' Position in _sheetNames, not in the workbook's Sheets collection; because that list omits
	''' the excluded sheet, the two numberings can differ.
	''' </summary>
	Private _addListBoxToSheetIndex As Integer

	''' <summary>
	''' UpdateSheetNames must run before GenerateNewListName, since the proposed name is checked
	''' against the collected names; the item count and checkbox start from the values SaveSettings
	''' stored last time.
	''' </summary>
	Friend Sub New(workbook As Excel.Workbook)
		_workbook = workbook
		_itemCount = My.Settings.NewListItemCount.ToString()
		_addListBox = My.Settings.AddListBox
		UpdateSheetNames()
		_listName = GenerateNewListName()
	End Sub

	Public ReadOnly Property Header As String
		Get
			Return Globals.ThisAddIn.StringResource.Translate("AddNewListDialogPresenter.Header")
		End Get
	End Property

	Public ReadOnly Property ListHeader As String
		Get
			Dim stringResource = Globals.ThisAddIn.StringResource
			Return stringResource.Translate("AddNewListView.NewListNameTextBlock.Text")
		End Get
	End Property

	Public ReadOnly Property ListTooltip As String
		Get
			Dim stringResource = Globals.ThisAddIn.StringResource
			Return stringResource.Translate("AddNewListView.NewListNameTextBox.ToolTip")
		End Get
	End Property

	Public ReadOnly Property ItemCountHeader As String
		Get
			Dim stringResource = Globals.ThisAddIn.StringResource
			Return stringResource.Translate("AddNewListView.ItemCountTextBlock.Text")
		End Get
	End Property

	Public ReadOnly Property ItemCountTooltip As String
		Get
			Dim stringResource = Globals.ThisAddIn.StringResource
			Return stringResource.Translate("AddNewListView.ItemCountTextBox.ToolTip")
		End Get
	End Property

	Public ReadOnly Property CheckBoxHeader As String
		Get
			Dim stringResource = Globals.ThisAddIn.StringResource
			Return stringResource.Translate("AddNewListView.AddListBoxCheckBox.Content")
		End Get
	End Property

	Public ReadOnly Property CheckBoxTooltip As String
		Get
			Dim stringResource = Globals.ThisAddIn.StringResource
			Return stringResource.Translate("AddNewListView.AddListBoxCheckBox.ToolTip")
		End Get
	End Property


	Public ReadOnly Property ComboBoxTooltip As String
		Get
			Dim stringResource = Globals.ThisAddIn.StringResource
			Return stringResource.Translate("AddNewListView.SheetNameComboBox.ToolTip")
		End Get
	End Property

	Friend ReadOnly Property Workbook As Excel.Workbook
		Get
			Return _workbook
		End Get
	End Property

	Public ReadOnly Property SheetNames As List(Of String)
		Get
			Return _sheetNames
		End Get
	End Property

	Public Property ListName As String
		Get
			Return _listName
		End Get
		Set(value As String)
			_listName = value
		End Set
	End Property

	Public Property ItemCount As String
		Get
			Return _itemCount
		End Get
		Set(value As String)
			_itemCount = value
		End Set
	End Property

	Public Property AddListBox As Boolean
		Get
			Return _addListBox
		End Get
		Set(value As Boolean)
			_addListBox = value
		End Set
	End Property

	Public Property AddListBoxToSheetIndex As Integer
		Get
			Return _addListBoxToSheetIndex
		End Get
		Set(value As Integer)
			_addListBoxToSheetIndex = value
		End Set
	End Property

	Private _okCommand As OkCommand = New OkCommand(Me)

	Public ReadOnly Property OkCommand As OkCommand
		Get
			Return _okCommand
		End Get
	End Property

	Private _cancelCommand As CancelCommand = New CancelCommand(Me)

	Public ReadOnly Property CancelCommand As CancelCommand
		Get
			Return _cancelCommand
		End Get
	End Property

	Public Event Closed As EventHandler(Of ClosedEventArgs)

	Protected Sub OnClosed(e As ClosedEventArgs)
		RaiseEvent Closed(Me, e)
	End Sub

	''' <summary>
	''' On OK, validation gates everything, the sheet is built before the settings are stored, and
	''' Closed comes last, so a listener sees the finished workbook. A failed validation returns
	''' after its message box with nothing saved and the dialog still open.
	''' </summary>
	Friend Sub Close(result As Windows.Forms.DialogResult)
		If (result = Windows.Forms.DialogResult.OK) Then
			If (Me.Validate()) Then
				CreateList()
				SaveSettings()
				OnClosed(New ClosedEventArgs(result))
			End If
		Else
			OnClosed(New ClosedEventArgs(result))
		End If
	End Sub

	Private Sub UpdateSheetNames()
		' Excel sheet indices are 1-based, hence the range from 1 to Count; the excluded sheet is
		' skipped by an exact, case-sensitive name match.
		For Each j In Enumerable.Range(1, _workbook.Sheets.Count)
			_workbook.UsingWorksheet(j, Sub(sheet As Excel.Worksheet)
											If (Not String.Equals(sheet.Name, "SolidWorks")) Then
												_sheetNames.Add(sheet.Name)
											End If
										End Sub
									)
		Next
	End Sub

	''' <summary>
	''' Runs every check rather than stopping at the first failure, so one message box lists all
	''' problems. An empty or null name, a name already present ignoring case, and a count that is
	''' not a positive Int32, such as "0", "-3", "abc" or one past Int32 range, each fail.
	''' </summary>
	Private Function Validate() As Boolean
		Dim result As Boolean = True
		Dim builder As StringBuilder = New StringBuilder()
		Dim stringResource = Globals.ThisAddIn.StringResource


		builder.AppendLine(stringResource.Translate("AddNewListDialogPresenter.ValidationErrorMessageBox.Message"))

		If (String.IsNullOrEmpty(_listName)) Then
			result = False
			builder.AppendLine(stringResource.Translate("AddNewListDialogPresenter.ValidationErrorMessageBox.SheetNameIsEmptyStringMessage"))
		End If

		If (_sheetNames.Contains(_listName, StringComparer.CurrentCultureIgnoreCase)) Then
			result = False
			builder.AppendLine(String.Format(stringResource.Translate("AddNewListDialogPresenter.ValidationErrorMessageBox.SheetAlreadyExistsMessage"), _listName))
		End If

		Dim itemCount As Integer

		If (Integer.TryParse(_itemCount, itemCount) = False OrElse itemCount <= 0) Then
			result = False
			builder.AppendLine(stringResource.Translate("AddNewListDialogPresenter.ValidationErrorMessageBox.ItemCountIsInvalidMessage"))
		End If

		If (result = False) Then
			Dim caption = stringResource.Translate("AddNewListDialogPresenter.ValidationErrorMessageBox.Caption")
			Windows.Forms.MessageBox.Show(builder.ToString(), caption, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
		End If

		Return result
	End Function

	Private Sub CreateList()
		' Builds the layout of the new sheet; it is handed to AddWorksheet rather than run here.
		Dim sheetInitializer = Sub(newSheet As Excel.Worksheet)
								   newSheet.UsingRange("B1", Sub(r As Excel.Range)
																 r.FormulaR1C1 = "Sample" & vbCrLf & "values"
															 End Sub
													   )
								   ' Cannot fail here because CreateList is only reached after
								   ' Validate accepted the count.
								   Dim itemCount2 = Int32.Parse(_itemCount)

								   If (_addListBox And itemCount2 > 0) Then
									   ' The index selects a name in SheetNames, and the sheet
									   ' is found by that name. The dropdown is added and that
									   ' sheet activated before the list cells below are
									   ' written.
									   Dim selectedSheetName = _sheetNames.ElementAtOrDefault(_addListBoxToSheetIndex)
									   ' If the index is outside SheetNames, ElementAtOrDefault
									   ' yields Nothing, no sheet name matches, and no dropdown is
									   ' added. The callback returns False on the matching sheet
									   ' and True otherwise.
									   _workbook.ForEachWorksheet(Function(selectedSheet As Excel.Worksheet)
																	  If (String.Equals(selectedSheet.Name, selectedSheetName)) Then
																		  LateBoundFunctions.CreateDropdown(selectedSheet, _listName, itemCount2)
																		  selectedSheet.Activate()
																		  Return False
																	  End If
																	  Return True
																  End Function
																)
								   End If

								   newSheet.UsingRange("A1", Sub(r As Excel.Range) r.FormulaR1C1 = 1)
								   ' With 5 items the range relative to B2 runs from R[1] to R[5],
								   ' that is B3:B7, exactly the rows the loop below fills, and
								   ' R1C1 points at A1; with A1 = 1, B2 shows B3's value, 10.
								   newSheet.UsingRange("B2", Sub(r As Excel.Range) r.FormulaR1C1 = $"=INDEX(R[1]C[0]:R[{itemCount2}]C[0],R1C1)")
								   newSheet.UsingRange("A2", Sub(r As Excel.Range) r.Value = "Selected values ->")

								   ' Rows 3 to itemCount+2 hold item n = row - 2: row 3 gets the
								   ' list name plus " 1" in A and 10 in B, row 4 gets " 2" and 20,
								   ' and so on.
								   For rowIndex = 3 To itemCount2 + 2
									   newSheet.UsingRange("A" & rowIndex, Sub(j As Excel.Range) j.FormulaR1C1 = _listName & " " & (rowIndex - 2))
									   newSheet.UsingRange("B" & rowIndex, Sub(j As Excel.Range) j.FormulaR1C1 = CStr((rowIndex - 2) * 10))
								   Next

								   newSheet.UsingColumns("A:A", Sub(r As Excel.Range)
																	r.ColumnWidth = 20
																	r.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
																End Sub
														)
								   newSheet.UsingColumns("B:B", Sub(r As Excel.Range) r.ColumnWidth = 15)

								   newSheet.UsingRow("1:1", Sub(r As Excel.Range)
															End Sub
													)

								   ' Returns an action that gives an interior the given color
								   ' index with a solid pattern, so the two header rows below
								   ' share one setup.
								   Dim colorFactory As Func(Of Integer, Action(Of Excel.Interior)) = Function(colorIndex As Integer)
																										 Return Sub(ir As Excel.Interior)
																													ir.ColorIndex = colorIndex
																													ir.Pattern = Excel.XlPattern.xlPatternSolid
																												End Sub
																									 End Function
								   newSheet.UsingRow("1:1", Sub(r As Excel.Range)
																r.UsingInterior(colorFactory(15))
															End Sub
													)
								   newSheet.UsingRow("2:2", Sub(r As Excel.Range)
																r.UsingInterior(colorFactory(37))
															End Sub
													)
							   End Sub

		Dim handled As Boolean = False

		' Looks for the excluded sheet ignoring case; if found, the new sheet is added with it as
		' the third AddWorksheet argument, and handled is set so the fallback is skipped.
		_workbook.ForEachWorksheet(Function(sheet As Excel.Worksheet)
									   Dim result As Boolean
									   If (sheet.Name.Equals("SolidWorks", StringComparison.CurrentCultureIgnoreCase)) Then
										   handled = True
										   _workbook.AddWorksheet(_listName, sheetInitializer, sheet, Nothing)
										   result = False
									   Else
										   result = True
									   End If

									   Return result
								   End Function
				)

		' Without that sheet, the workbook's first sheet is passed as the fourth argument instead.
		If (Not handled) Then
			_workbook.UsingWorksheet(1, Sub(firstSheet As Excel.Worksheet) _workbook.AddWorksheet(_listName, sheetInitializer, Nothing, firstSheet))
		End If
	End Sub

	''' <summary>
	''' CInt is safe because SaveSettings only follows a successful Validate; the stored values seed
	''' the next dialog's constructor.
	''' </summary>
	Private Sub SaveSettings()
		My.Settings.AddListBox = Me._addListBox
		My.Settings.NewListItemCount = CInt(Me._itemCount)
	End Sub

	''' <summary>
	''' Formats the translated template with 1, 2, 3 and so on, returning the first result not
	''' already among the sheet names ignoring case; if the result for 1 exists, the one for 2 is
	''' tried next.
	''' </summary>
	Private Function GenerateNewListName() As String
		Dim index As Integer = 1
		Dim newListName = Globals.ThisAddIn.StringResource.Translate("AddNewListDialogPresenter.NewListName")
		Dim name As String = String.Empty

		Do
			name = String.Format(newListName, index)
			index = index + 1
		Loop While (_sheetNames.Contains(name, StringComparer.CurrentCultureIgnoreCase))
		Return name
	End Function

End Class

Public Class ClosedEventArgs
	Inherits EventArgs

	Private _result As Windows.Forms.DialogResult

	Friend Sub New(result As Windows.Forms.DialogResult)
		_result = result
	End Sub

	Public ReadOnly Property Result As Windows.Forms.DialogResult
		Get
			Return _result
		End Get
	End Property
End Class

''' <summary>
''' Enabled from construction; closes the dialog through the OK path, and the string passed to the
''' base is its localization path.
''' </summary>
Public Class OkCommand
	Inherits CommandPresenterBase

	Private _presenter As AddNewListDialogPresenter

	Public Sub New(parent As AddNewListDialogPresenter)
		MyBase.New("AddNewListDialogPresenter.OkCommand")
		_presenter = parent
		CanExecute = True
	End Sub

	Public ReadOnly Property Presenter As AddNewListDialogPresenter
		Get
			Return _presenter
		End Get
	End Property

	''' <summary>
	''' The base raises Executing and Executed before Close runs, so Executed fires before the list
	''' is validated or created.
	''' </summary>
	Protected Overrides Sub DoExecute(parameter As Object)
		MyBase.DoExecute(parameter)
		_presenter.Close(Windows.Forms.DialogResult.OK)
	End Sub

End Class

''' <summary>
''' Mirrors OkCommand, but for Cancel, Close skips validation and creation and raises Closed
''' directly.
''' </summary>
Public Class CancelCommand
	Inherits CommandPresenterBase

	Private _presenter As AddNewListDialogPresenter

	Public Sub New(parent As AddNewListDialogPresenter)
		MyBase.New("AddNewListDialogPresenter.CancelCommand")
		_presenter = parent
		CanExecute = True
	End Sub

	Public ReadOnly Property Presenter As AddNewListDialogPresenter
		Get
			Return _presenter
		End Get
	End Property

	Protected Overrides Sub DoExecute(parameter As Object)
		MyBase.DoExecute(parameter)
		_presenter.Close(Windows.Forms.DialogResult.Cancel)
	End Sub

End Class
