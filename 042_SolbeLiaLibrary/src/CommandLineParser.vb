' Dictionary-based parser in which Commands maps an alias to a switch name, and Parse fills Result
' with switch name to value text. A switch followed by a plain token takes that token as its
' value, and a switch followed by nothing gets "True".
Imports System.ComponentModel
Imports System.Globalization
Imports SolbeLia.Library.Common.Extensions

Public Class CommandLineParser
  Private ReadOnly _commands As Dictionary(Of String, String)

  Private ReadOnly _result As Dictionary(Of String, String)

  Public Sub New()
    _commands = New Dictionary(Of String, String)()
    _result = New Dictionary(Of String, String)()
  End Sub

  Public ReadOnly Property Commands As Dictionary(Of String, String)
    Get
      Return _commands
    End Get
  End Property

  Public ReadOnly Property Result As Dictionary(Of String, String)
    Get
      Return _result
    End Get
  End Property

  Public Sub Parse(ByVal arguments As String())
    If (arguments Is Nothing) Then Throw New ArgumentNullException("arguments")

    ' Store the found switch
    Dim foundSwitch As String = Nothing

    ' parse the arguments
    For Each item As String In arguments
      ' A repeated stand-alone switch does not reset an earlier value, while a repeated switch
      ' with a value overwrites it.
      If item.StartsWith(Chr(&H2D)) Then
        ' We found a switch
        If (foundSwitch IsNot Nothing) AndAlso (Not _result.ContainsKey(foundSwitch)) Then
          ' This is a trick to handle stand-alone switches
          _result.Add(foundSwitch, True.ToString())
        End If

        ' Alias lookup is exact and case-sensitive, and an unknown switch keeps its own text as
        ' its name. With Commands v mapped to verbose, the input prefixed v, prefixed x, then 1
        ' gives verbose=True and x=1.
        If _commands.ContainsKey(item.Substring(1)) Then
          foundSwitch = _commands(item.Substring(1))
        Else
          foundSwitch = item.Substring(1)
        End If
      Else
        If (foundSwitch IsNot Nothing) Then
          If (Not _result.ContainsKey(foundSwitch)) Then
            _result.Add(foundSwitch, item)
          Else
            _result(foundSwitch) = item
          End If

          foundSwitch = Nothing
        End If
      End If
    Next

    If (foundSwitch IsNot Nothing) AndAlso (Not _result.ContainsKey(foundSwitch)) Then
      _result.Add(foundSwitch, True.ToString(CultureInfo.InvariantCulture))
    End If
  End Sub
End Class
