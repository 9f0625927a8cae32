' Presents an assign-variable-value section in the profile tree. It builds the header text,
' validates the section and hands editing to AssignmentEditorPresenter. The header takes one of
' two forms, depending on whether a lookup table is set. Validation runs every check in sequence,
' and each failing check adds its own error, so one section can report several problems at once.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports System.Text

Public Class AssignmentSectionPresenter
  Inherits ProfileSectionPresenter(Of AssignVariableValueSection)

#Region "Constructors"

  Public Sub New(serviceContainer As IServiceContainer, section As AssignVariableValueSection)
    MyBase.New(serviceContainer, section)
  End Sub

#End Region

#Region "Methods"

  Friend Overrides Sub UpdateHeader()
    MyBase.UpdateHeader()

    ' Without a lookup table, source variable Width and target Height give "Assign Width to
    ' Height". With no source, no expression and no target, the header reads "Assign ? to ?".
    Dim stringBuilder As New StringBuilder()

    If Section.LookupTable Is Nothing Then
      stringBuilder.Append("Assign ")


      ' In the header, a source variable is shown in preference to an expression.
      If Section.SourceVariable Is Nothing Then
        If String.IsNullOrEmpty(Section.Expression) Then
          stringBuilder.Append("?")
        Else
          stringBuilder.Append(Section.Expression)
        End If
      Else
        stringBuilder.Append(Section.SourceVariable.Name)
      End If

      stringBuilder.Append(" to ")

      If Section.Variable Is Nothing Then
        stringBuilder.Append("?")
      Else
        stringBuilder.Append(Section.Variable.Name)
      End If

    Else
      ' With a lookup table, variable Size and table Sizes give "Lookup Size in Sizes".
      stringBuilder.Append("Lookup ")
      If Section.Variable Is Nothing Then
        stringBuilder.Append("?")
      Else
        stringBuilder.Append(Section.Variable.Name)
      End If
      stringBuilder.Append(" in ")

      If Section.LookupTable Is Nothing Then
        stringBuilder.Append("?")
      Else
        stringBuilder.Append(Section.LookupTable.Name)
      End If
    End If

    Header = stringBuilder.ToString()
  End Sub

  Protected Overrides Function DoValidate() As ValidationResultPresenter
    Dim result = MyBase.DoValidate()

    If Section.Variable Is Nothing Then
      result.TryAddError("Variable is not selected.", "Please select a variable to assign.")
    Else
      Dim variableId = Section.Variable.Id
      ' Collects every assignment under the same parent that refers to the same variable id. A
      ' count above one is reported as a duplicate assignment.
      Dim duplicateAssignments = Section.Parent.FindChildren(Of AssignVariableValueSection)().Where(Function(a) a.VariableRef = variableId).Select(Function(a) a)

      If duplicateAssignments.Count > 1 Then
        result.TryAddError($"Multiple assignments for variable {Section.Variable.Name}.", "You can add only one assignment per variable. Please remove duplicate assignments.")
      End If
    End If

    ' Exactly one of source variable and expression must be set. The expression is compiled only
    ' when it is present, and the message of any compile exception becomes the error detail.
    If String.IsNullOrEmpty(Section.Expression) Then
      If Section.SourceVariable Is Nothing Then
        result.TryAddError("Source variable or expression is not set.", "Please select either source variable or enter an expression.")
      End If
    Else
      If Section.SourceVariable IsNot Nothing Then
        result.TryAddError("Both source variable and expression are set.", "Please select either source variable or enter an expression.")
      End If

      Try
        Section.Compile(True)
      Catch ex As Exception
        result.TryAddError("Expression is invalid.", ex.Message)
      End Try
    End If

    ' Key and value columns are required only when a lookup table is chosen.
    If Section.LookupTable IsNot Nothing Then
      If Section.KeyColumn Is Nothing Then
        result.TryAddError("Key column is not set.", "Please select table column to be used as lookup key.")
      End If

      If Section.ValueColumn Is Nothing Then
        result.TryAddError("Value column is not set.", "Please select table column to be used as lookup value.")
      End If
    End If

    Return result
  End Function

  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New AssignmentEditorPresenter(Me, editorClosed)
  End Function

#End Region

End Class
