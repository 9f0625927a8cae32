''' <summary>
''' Collects timestamped text lines in memory and writes them to a file in one pass. Callers build
''' the open line with Append and close it with AppendLine, which stamps the closing time and opens
''' a fresh line, so there is always an open line to receive text. Save writes the closed lines, any
''' unfinished text and a footer, replacing any earlier file at Path. Nothing reaches disk unless
''' SaveFlag is True when Save runs.
''' </summary>
Public Class Log
    Private _lines As New List(Of LogLine)
    Private _currentLine As LogLine
    Private _path As String
    ''' <summary>
    ''' Defaults to False, so Save writes nothing until a caller turns it on.
    ''' </summary>
    Private _saveFlag As Boolean = False
    Private _lineSeparator As String = "-------------------------"

    Public ReadOnly Property Path As String
        Get
            Return _path
        End Get
    End Property

    Public Property SaveFlag As Boolean
        Get
            Return _saveFlag
        End Get
        Set(value As Boolean)
            _saveFlag = value
        End Set
    End Property

    Public Property LineSeparator As String
        Get
            Return _lineSeparator
        End Get
        Set(value As String)
            _lineSeparator = value
        End Set
    End Property

    Public Sub New(path As String)
        _path = path
        ' Opens the first line so the Append methods never find _currentLine empty.
        Me.NewLine()
    End Sub

    Private Sub NewLine()
        ' The finished line is re-stamped here, so its time shows when it was ended rather than
        ' when it was created.
        If (_currentLine IsNot Nothing) Then
            _currentLine.Time = DateTime.Now
        End If
        _currentLine = New LogLine()
        _lines.Add(_currentLine)
    End Sub

    ''' <summary>
    ''' When the argument is left out, the compiler fills callerName with the calling member's name,
    ''' which is then written as a whole line.
    ''' </summary>
    Public Sub AppendCallerName(<Runtime.CompilerServices.CallerMemberName> Optional callerName As String = "")
        Me.AppendLine(callerName)
    End Sub

    Public Sub AppendLineSeparator()
        Me.AppendLine(_lineSeparator)
    End Sub

    Public Sub Append(message As String)
        _currentLine.Append(message)
    End Sub

    ''' <summary>
    ''' Unlike the one-argument overload, these pass message through String.Format, so braces in it
    ''' are format items and a stray brace throws FormatException.
    ''' </summary>
    Public Sub Append(message As String, param1 As Object)
        _currentLine.Append(String.Format(message, param1))
    End Sub

    Public Sub Append(message As String, param1 As Object, param2 As Object)
        _currentLine.Append(String.Format(message, param1, param2))
    End Sub

    Public Sub Append(message As String, param1 As Object, param2 As Object, param3 As Object)
        _currentLine.Append(String.Format(message, param1, param2, param3))
    End Sub

    Public Sub AppendLine(message As String)
        _currentLine.Append(message)
        Me.NewLine()
    End Sub

    Public Sub AppendLine(message As String, param1 As Object)
        _currentLine.Append(String.Format(message, param1))
        Me.NewLine()
    End Sub

    Public Sub AppendLine(message As String, param1 As Object, param2 As Object)
        _currentLine.Append(String.Format(message, param1, param2))
        Me.NewLine()
    End Sub

    Public Sub AppendLine(message As String, param1 As Object, param2 As Object, param3 As Object)
        _currentLine.Append(String.Format(message, param1, param2, param3))
        Me.NewLine()
    End Sub

    Public Sub Save()
        If SaveFlag Then
            ' The directory is created on demand, and the False argument to StreamWriter replaces
            ' any existing file instead of appending to it.
            Dim directory As String = IO.Path.GetDirectoryName(Me.Path)
            If IO.Directory.Exists(directory) = False Then
                IO.Directory.CreateDirectory(directory)
            End If
            Using writer As New IO.StreamWriter(Me.Path, False)
                ' Skips the empty line left open by the last AppendLine. A line holding text that was
                ' never ended is still written.
                For Each line In _lines
                    If line IsNot _currentLine OrElse Not String.IsNullOrEmpty(line.Message) Then
                        writer.WriteLine(line.ToString())
                    End If
                Next
                ' The footer is a new LogLine, so its time is the moment of saving.
                Dim footer As New LogLine()
                footer.Append("Log saved.")
                writer.WriteLine(footer.ToString())
            End Using
        End If
    End Sub

End Class
Public Class LogLine
    Private _time As DateTime = DateTime.Now
    Private _sb As New System.Text.StringBuilder()

    Public Property Time As DateTime
        Get
            Return _time
        End Get
        Set(value As DateTime)
            _time = value
        End Set
    End Property

    Friend Sub New()

    End Sub

    Public Sub Append(message As String)
        _sb.Append(message)
    End Sub

    Public ReadOnly Property Message As String
        Get
            Return _sb.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Writes the stamp as zero-padded year, month and day, then 24-hour hour, minute and second,
    ''' with underscores inside each group; a minute of 5 prints as 05.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim prefix As String = String.Format("{0:0000}_{1:00}_{2:00} {3:00}_{4:00}_{5:00}", _time.Year, _time.Month, _time.Day, _time.Hour, _time.Minute, _time.Second)
        Return String.Format("{0}: {1}", prefix, _sb.ToString())
    End Function

End Class
