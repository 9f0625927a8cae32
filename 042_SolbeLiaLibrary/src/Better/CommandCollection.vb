' Keeps Command objects in an observable list and looks them up case-insensitively, first by
' abbreviation and then by name. The Add overloads ignore a command whose abbreviation already
' resolves to an entry. ValueAs returns a type default when the switch is absent.
Imports System.Collections.ObjectModel
Imports System.Text

Namespace Better

  Public Class CommandCollection
    Inherits ObservableCollection(Of Command)

    Public Sub New()
    End Sub

    Public Overloads Sub Add(ByVal abbreviation As String, ByVal commandName As String)
      If Not Contains(abbreviation) Then
        Add(New StringCommand(abbreviation, commandName))
      End If
    End Sub

    Public Overloads Sub Add(ByVal abbreviation As String, ByVal commandName As String, ByVal description As String)
      If Not Contains(abbreviation) Then
        Add(New StringCommand(abbreviation, commandName, description))
      End If
    End Sub

    ''' <summary>
    ''' Contains also matches names, so a command whose abbreviation equals another command's name
    ''' is silently not added.
    ''' </summary>
    Public Overloads Sub Add(ByVal command As Command)
      If Not Contains(command.Abbreviation) Then
        MyBase.Add(command)
      End If
    End Sub

    ''' <summary>
    ''' The query is deferred: Count runs it once and FirstOrDefault runs it again. Name matching is
    ''' tried only when no abbreviation matches, and Nothing is returned when neither does.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal abbreviation As String) As Command
      Get
        Dim matches = From c In Me
                      Where String.Equals(c.Abbreviation, abbreviation, StringComparison.InvariantCultureIgnoreCase)
                      Select c
        If matches.Count = 0 Then
          matches = From c In Me
                    Where String.Equals(c.Name, abbreviation, StringComparison.InvariantCultureIgnoreCase)
                    Select c
        End If
        Return matches.FirstOrDefault
      End Get
    End Property

    Public Overloads Function Contains(ByVal abbreviation As String) As Boolean
      Return Me(abbreviation) IsNot Nothing
    End Function

    Public Overrides Function ToString() As String
      Dim sb As New StringBuilder
      For Each cmd As Command In Me
        sb.AppendLine(String.Format("{0}  {1} {2}", cmd.Abbreviation, cmd.Name, cmd.Description))
      Next
      Return sb.ToString()
    End Function

    Public Function ValueAs(Of T)(ByVal abbreviation As String) As T
      Return CType(ValueAs(abbreviation, GetType(T)), T)
    End Function

    ''' <summary>
    ''' A missing switch gives the same result as an empty value: the type's default, or Nothing.
    ''' </summary>
    Public Function ValueAs(ByVal abbreviation As String, ByVal t As System.Type) As Object
      If Contains(abbreviation) Then
        Return Me(abbreviation).ValueAs(t)
      ElseIf t.IsValueType Then
        Return Activator.CreateInstance(t)
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Skips the duplicate check and throws InvalidCastException for anything that is not a
    ''' Command.
    ''' </summary>
    Public Sub AddChild(ByVal value As Object)
      MyBase.Add(DirectCast(value, Command))
    End Sub
  End Class

End Namespace
