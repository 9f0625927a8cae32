''' <summary>
''' Bit flags choosing which steps the Window.Text setter runs; values combine with Or.
''' </summary>
Public Enum SetTextMode
  SetFocus = 1
  SendMessage = 2
  SetWindowText = 4
  SelectText = 8
  CutPaste = 16
End Enum
