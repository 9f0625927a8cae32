' Parses an argument array into Result by pairing each prefixed switch token with the unprefixed
' token that follows it. Switches registered in Commands are found by abbreviation or name, and
' unknown ones are created on the fly, optionally typed by a suffix after a colon. UpdateSettings
' then copies Result into an ApplicationSettingsBase by command name, so the call order is:
' register Commands, Parse, then UpdateSettings. Result is never cleared, so repeated Parse calls
' accumulate.
Imports System.ComponentModel
Imports System.Configuration
Imports SolbeLia.Library.Common.Extensions

Namespace Better

  Public Class CommandLineParser
    Private ReadOnly _commands As CommandCollection

    Private ReadOnly _result As CommandCollection

    Public Sub New()
      _commands = New CommandCollection()
      _result = New CommandCollection()
    End Sub

    Public ReadOnly Property Commands As CommandCollection
      Get
        Return _commands
      End Get
    End Property

    Public ReadOnly Property Result As CommandCollection
      Get
        Return _result
      End Get
    End Property

    ''' <summary>
    ''' A DictionaryCommand is created only for a type suffix equal to DICT in any casing. Either
    ''' way the new command has no Name, so UpdateSettings skips it.
    ''' </summary>
    Private Function CreateCommand(ByVal type As String, ByVal abbreviation As String) As Command
      If type.ToUpperInvariant.Equals("DICT") Then
        Return New DictionaryCommand(abbreviation, Chr(&H3D), Chr(&H3B))
      Else
        Return New StringCommand(abbreviation)
      End If
    End Function

    Public Sub Parse(ByVal arguments As String())
      If (arguments Is Nothing) Then Throw New ArgumentNullException("arguments")

      ' Store the found switch
      Dim foundCommand As Command = Nothing

      ' parse the arguments
      For Each item As String In arguments
        ' A pending switch that got no value is stored as a StringCommand copy with an empty
        ' value, even if it was a DictionaryCommand, and the registered command is left untouched.
        ' For prefixed v, prefixed n, then 5, Result ends with v empty and n set to 5.
        If item.StartsWith(Chr(&H2D)) Then
          ' We found a switch
          If (foundCommand IsNot Nothing) AndAlso (Not _result.Contains(foundCommand.Abbreviation)) Then
            ' This is a trick to handle stand-alone switches
            _result.Add(New StringCommand(foundCommand, String.Empty))
          End If

          Dim commandName = item.Substring(1)
          Dim type As String = String.Empty
          ' The suffix is taken only when there is exactly one colon; with more, the whole text
          ' stays the name. The suffix is ignored for registered commands.
          If commandName.Contains(":") Then
            Dim splitted = commandName.Split({":"c})
            If splitted.Count = 2 Then
              commandName = splitted(0)
              type = splitted(1)
            End If
          End If

          If _commands.Contains(commandName) Then
            foundCommand = _commands(commandName)
          Else
            foundCommand = CreateCommand(type, commandName)
          End If
        Else
          ' A plain token with no pending switch is dropped, and each switch consumes at most one
          ' value.
          If (foundCommand IsNot Nothing) Then
            If (Not _result.Contains(foundCommand.Abbreviation)) Then
              ' A registered command receives the value itself and is stored, so Commands and
              ' Result share that instance. A later value for the same switch overwrites the
              ' earlier one.
              foundCommand.Value = item
              _result.Add(foundCommand)
            Else
              _result(foundCommand.Abbreviation).Value = item
            End If

            foundCommand = Nothing
          End If
        End If
      Next

      If (foundCommand IsNot Nothing) AndAlso (Not _result.Contains(foundCommand.Abbreviation)) Then
        _result.Add(New StringCommand(foundCommand, String.Empty))
      End If
    End Sub

    Public Sub UpdateSettings(ByVal settings As ApplicationSettingsBase)
      Dim props As New Dictionary(Of String, SettingsProperty)
      For Each s As SettingsProperty In settings.Properties
        props.Add(s.Name, s)
      Next

      For Each resultCommand As Command In _result
        ' Matching uses the command Name with the dictionary's case-sensitive default comparer.
        ' Conversion errors from ValueAs propagate to the caller.
        If Not String.IsNullOrEmpty(resultCommand.Name) AndAlso props.ContainsKey(resultCommand.Name) Then
          Dim prop = props(resultCommand.Name)
          settings(resultCommand.Name) = resultCommand.ValueAs(prop.PropertyType)
        End If
      Next
    End Sub
  End Class

End Namespace
