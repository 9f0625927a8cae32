' Finds command types by their SelectionTypeAttribute and hands out those matching a requested
' selection type. ResolveCommandTypes fills the shared _types cache once, on the first call to
' GetCommandsForSelection, which then filters that cache on each call.
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Windows.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Common

Partial Class CommandRow
  Implements IDisposable

  ''' <summary>
  ''' Shared across all instances and Nothing until the first lookup, which fills it.
  ''' </summary>
  Private Shared _types As List(Of Type)

  Private Shared Sub ResolveCommandTypes()
    Dim currentAssembly As IEnumerable(Of Type) = Assembly.GetExecutingAssembly().GetTypes()
    ' Scans both the executing assembly and the assembly that defines ICommandAutomateWorks.
    Dim commandInterface As IEnumerable(Of Type) = GetType(ICommandAutomateWorks).Assembly.GetTypes()

    ' Keeps only types carrying at least one attribute for All, Sketch or SketchAndDrawing, so
    ' later requests can never return a type outside that set.
    Dim query = From type In currentAssembly.Concat(commandInterface)
                    Let attributes =
                        Attribute.GetCustomAttributes(type, GetType(SelectionTypeAttribute), True) _
                            .OfType(Of SelectionTypeAttribute)()
                    Where (From attribute In attributes
                              Where attribute.SelectionType = SelectionType.All _
                              OrElse attribute.SelectionType = SelectionType.Sketch _
                              OrElse attribute.SelectionType = SelectionType.SketchAndDrawing
                              Select attribute).Any()
                    Select type
    _types = query.ToList()
  End Sub

  Public Shared Iterator Function GetCommandsForSelection(selectionType As SelectionType) As IEnumerable(Of Type)

    If _types Is Nothing Then
      ResolveCommandTypes()
    End If

    For Each type In _types
      ' Inherit is True here, so a type cached only through an inherited attribute is still
      ' matched.
      Dim attrs = type.GetCustomAttributes(GetType(SelectionTypeAttribute), True)
      For i = 0 To attrs.Length - 1
        Dim attribute = CType(attrs(i), SelectionTypeAttribute)
        ' Bitwise overlap, so the type matches when any flag it declares is also in the request.
        If (attribute.SelectionType And selectionType) > 0 Then
          Yield type
          ' Stops after the first matching attribute, so a type is yielded once even when several
          ' attributes match.
          Exit For
        End If
      Next

    Next

  End Function

End Class
