' Defines two profile sections backed by XML elements. RegularListsSection turns legacy list
' markup into regular list sections and builds a ProfileDataSource element. TextFileSection
' describes a delimited text file and exposes its separator, encoding and header options. Its
' SynchronizeTable reads the file twice: the first pass sizes and names the child column sections,
' and the second drops and recreates the database table, then inserts every data row in one
' transaction. Separator directive lines in the file can change the delimiter, and the second pass
' uses whatever delimiter the first pass ended with.
Namespace SolbeLia.ObveVik
Public Class RegularListsSection
  Inherits ListTypeSection

  Friend Sub New(ByVal sourceElement As System.Xml.Linq.XElement)
    MyBase.New(sourceElement)
  End Sub

  Friend Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' The element is detached from its parent, if it has one, before its List children in the
  ''' profile namespace are parsed. The root's base64 list data is cleared before the base parsing
  ''' runs.
  ''' </summary>
  Protected Overrides Sub ParseLegacyData()
    Const MAC_NS = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
    Dim xname = System.Xml.Linq.XNamespace.Get(MAC_NS).GetName("List")

    If Element.Parent IsNot Nothing Then
      Element.Remove()
    End If
    Me.ParseLegacyData(Of RegularListSection)(Element.Elements(xname),
                                              "Regular lists",
                                              Nothing)


    RootSection.Lists.ClearBase64Data()
    MyBase.ParseLegacyData()
  End Sub

  ''' <summary>
  ''' The xmlns-namespace attribute named cw becomes an xmlns:cw declaration, so the element binds
  ''' the cw prefix to the profile namespace.
  ''' </summary>
  Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
    Const namespc = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"

    Dim xname = System.Xml.Linq.XNamespace.Get(namespc).GetName("ProfileDataSource")
    Dim xattr = System.Xml.Linq.XNamespace.Get("http://www.w3.org/2000/xmlns/").GetName("cw")

    Dim e As New System.Xml.Linq.XElement(xname)
    e.Add(New System.Xml.Linq.XAttribute(xattr, namespc))
    Return e
  End Function
End Class

Public Class TextFileSection
  Inherits DataFileSection

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(ByVal sourceElement As System.Xml.Linq.XElement)
    MyBase.New(sourceElement)
  End Sub

  Public Sub New()
  End Sub

  ''' <summary>
  ''' Every new TextFile element gets a fresh GUID as its Id, so separately created sections never
  ''' share an Id.
  ''' </summary>
  Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
    Const namespc = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"

    Dim xname = System.Xml.Linq.XNamespace.Get(namespc).GetName("TextFile")
    Dim xattr = System.Xml.Linq.XNamespace.Get("").GetName("Id")
    Dim xattrNs = System.Xml.Linq.XNamespace.Get("http://www.w3.org/2000/xmlns/").GetName("cw")

    Dim e As New System.Xml.Linq.XElement(xname)
    e.Add(New System.Xml.Linq.XAttribute(xattr, System.Guid.NewGuid().ToString()))
    e.Add(New System.Xml.Linq.XAttribute(xattrNs, namespc))
    Return e
  End Function

  Public Overrides ReadOnly Property IsBuiltinSection As Boolean
    Get
      Return False
    End Get
  End Property

  <PropertyCategory("Behavior")>
  <IsEditableProperty()>
  Public Property TreatFirstRowAsColumnHeaders As Boolean
    Get
      Return TypedProperty(Of Boolean)("TreatFirstRowAsColumnHeaders").TypedValue
    End Get
    Set(value As Boolean)
      TypedProperty(Of Boolean)("TreatFirstRowAsColumnHeaders").TypedValue = value
    End Set
  End Property

  <PropertyCategory("Behavior")>
  <IsEditableProperty()>
  Public Property Separator As String
    Get
      Return [Property]("Separator").Value
    End Get
    Set(value As String)
      [Property]("Separator").Value = value
    End Set
  End Property

  <PropertyCategory("Behavior")>
  <IsMultipleChoiceProperty()>
  Public Property Encoding As String
    Get
      Return [Property]("Encoding").Value
    End Get
    Set(value As String)
      [Property]("Encoding").Value = value
    End Set
  End Property

  ''' <summary>
  ''' For Encoding, the choices start with a Nothing entry, which leaves SynchronizeTable on
  ''' detection, followed by the system's encoding names in sorted order.
  ''' </summary>
  Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As System.Collections.Generic.IEnumerable(Of Object)
    If prop.PropertyInfo.Name = "Encoding" Then
      Dim encodings = From e In System.Text.Encoding.GetEncodings() Order By e.Name Select e.Name
      Dim noEncoding As String() = {Nothing}
      Return noEncoding.Concat(encodings)
    End If
    Return MyBase.GetPotentialValuesFor(prop)
  End Function

  ''' <summary>
  ''' Splits a line into cells, and a cell that starts with a quote runs until the next
  ''' quote-plus-delimiter. For a;"b;c";d with ";", the first cell is a, a quote at index 2 makes
  ''' the cell run to index 6, which yields b;c, then d. A trailing delimiter adds no empty last
  ''' cell. An empty line yields one empty cell, and an empty delimiter yields the whole line.
  ''' </summary>
  <Diagnostics.DebuggerStepThrough()>
  Private Shared Iterator Function SplitLine(line As String, delimiter As String) As IEnumerable(Of String)
    If String.IsNullOrEmpty(line) Then
      Yield String.Empty
    ElseIf String.IsNullOrEmpty(delimiter) Then
      Yield line
    Else
      Dim quoteToken = """" & delimiter
      Dim pos As Integer = 0

      Dim sepToken As String
      Dim oldSepStart As Integer
      Do
        If line(pos) = """"c Then
          sepToken = quoteToken
          oldSepStart = pos + 1
        Else
          sepToken = delimiter
          oldSepStart = pos
        End If
        Dim ix = line.IndexOf(sepToken, oldSepStart)
        If ix < 0 Then
          Dim rest = line.Substring(oldSepStart)
          ' In a quoted last cell, the closing quote is dropped.
          If sepToken = quoteToken AndAlso rest.EndsWith("""") Then
            rest = rest.Substring(0, rest.Length - 1)
          End If
          Yield rest
          Exit Do
        Else
          Yield line.Substring(oldSepStart, ix - oldSepStart)
        End If

        pos = ix + sepToken.Length
      Loop While pos < line.Length
    End If
  End Function

  ''' <summary>
  ''' Matching ignores case, and the directive may be commented out with a leading apostrophe.
  ''' </summary>
  Private Shared Function IsSeparatorDirective(line As String) As Boolean
    Dim lower = line.ToLower()
    Return lower.StartsWith("set separator ") OrElse lower.StartsWith("'set separator ")
  End Function

  Public Overrides ReadOnly Property SupportsSynchronizationData As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' The synchronization data is the file's time stamp, or an empty string when no file is set.
  ''' </summary>
  Public Overrides Function GetSynchronizationData() As String
    If Me.FileName Is Nothing Then
      Return String.Empty
    End If

    Dim fi = GetFileTimeStamp(Me.FileName.FullName)
    Return fi
  End Function

  Private Shared Function GetEncoding(path As String) As System.Text.Encoding
    Dim buffer(4) As Byte
    Using file As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
      file.Read(buffer, 0, 4)
    End Using

    Using f As New IO.StreamReader(path, System.Text.Encoding.Default, True)
      f.Peek()
      Return f.CurrentEncoding
    End Using
  End Function

  Public Overrides Sub SynchronizeTable(cancellationToken As System.Threading.CancellationToken)
    If cancellationToken.IsCancellationRequested Then
      Return
    End If
    If Me.FileName Is Nothing Then
      Return
    End If

    Dim filePath As String = Me.FileName.FullName
    If String.IsNullOrEmpty(filePath) Then
      Return
    End If

    Dim sourceFolder = Me.FileName.DirectoryName
    If String.IsNullOrEmpty(sourceFolder) Then
      sourceFolder = DirectCast(Me.Parent, DataFolderSection).Path.FullName
    End If
    ' An empty folder is only an error when the profile has never been saved.
    If String.IsNullOrEmpty(sourceFolder) AndAlso Me.RootSection.Profile.DocumentIsNewAndHasNotYetBeenSaved Then
      Throw New InvalidOperationException("Unable to syncrhonize schema: profile is not saved.")
    End If

    If Not IO.File.Exists(filePath) Then
      Throw New IO.FileNotFoundException(String.Format("File not found: {0}", filePath))
    End If
    Dim maxNumberOfColumns As Integer = 0
    Dim columnHeaders() As String = Nothing

    Dim delimiter As String = Me.Separator

    ' Setting Encoding turns off byte-order-mark detection, and without it the system default
    ' encoding is used with detection.
    Dim fileEncoding As System.Text.Encoding = System.Text.Encoding.Default
    Dim withDetection As Boolean = True
    If Not String.IsNullOrEmpty(Me.Encoding) Then
      fileEncoding = System.Text.Encoding.GetEncoding(Me.Encoding)
      withDetection = False
    End If

    Using f As New IO.StreamReader(filePath, fileEncoding, withDetection)
      Dim line As String = f.ReadLine()
      Dim lineNumber = 0
      If String.IsNullOrEmpty(delimiter) Then
        delimiter = ";"
      End If
      While line IsNot Nothing
        If cancellationToken.IsCancellationRequested Then
          Return
        End If
        ' The delimiter is taken from the lower-cased line, so a letter separator ends up lower
        ' case. It applies to all later lines, and in the second pass the last directive seen
        ' wins.
        If line.ToLower().StartsWith("set separator ") Then
          delimiter = line.ToLower().Substring("set separator ".Length).Trim(" "c)
        ElseIf line.ToLower().StartsWith("'set separator ") Then
          delimiter = line.ToLower().Substring("'set separator ".Length).Trim(" "c)
        ElseIf (Me.TreatFirstRowAsColumnHeaders Or line.StartsWith("'")) And lineNumber = 0 Then
          columnHeaders = SplitLine(line, delimiter).ToArray()
          If line.StartsWith("'") Then
            columnHeaders(0) = columnHeaders(0).Substring(1)
          End If
          If maxNumberOfColumns < columnHeaders.Count Then
            maxNumberOfColumns = columnHeaders.Count
          End If
          lineNumber += 1
        ElseIf Not (line.StartsWith("'") Or line.Trim().Equals(String.Empty)) Then
          Dim cells = SplitLine(line, delimiter).ToArray()
          If maxNumberOfColumns < cells.Count Then
            maxNumberOfColumns = cells.Count
          End If
          lineNumber += 1
        End If

        line = f.ReadLine()
      End While
    End Using

    ' Surplus trailing columns are removed, and missing ones are added. New columns take a header
    ' name if one exists, else "Column n". With three columns and two headers, the third is named
    ' Column 3.
    If Me.Children.Count > maxNumberOfColumns Then
      Do While Me.Children.Count <> maxNumberOfColumns
        Me.Children.Last().Remove()
      Loop
    Else
      For i = Me.Children.Count To maxNumberOfColumns - 1
        Dim col As DataColumnSection = AddChild(Of DataColumnSection)(AddressOf GetTargetFeatureForNewSection, Nothing, Nothing)
        If columnHeaders Is Nothing OrElse (columnHeaders.Count - 1) < i Then
          col.Name = "Column " & (i + 1)
        Else
          col.Name = columnHeaders(i)
        End If
      Next
    End If

    ' Headers also rename columns that already existed, trimmed. Every header index has a column,
    ' because maxNumberOfColumns is at least the header count.
    If columnHeaders IsNot Nothing Then
      For i = 1 To columnHeaders.Count
        Dim col As DataColumnSection = DirectCast(Me.Children.Item(i - 1), DataColumnSection)
        col.Name = columnHeaders(i - 1).Trim()
      Next
    End If

    ' The table named after the section Id is dropped and rebuilt inside the transaction before
    ' rows are inserted.
    Using dbcnx As IDbConnection = Me.RootSection.Lists.OpenConnection()
      Using transaction As IDbTransaction = dbcnx.BeginTransaction
        Using cmd As IDbCommand = dbcnx.CreateCommand()
          cmd.CommandText = "drop table if exists """ & Me.Id & """"
          cmd.ExecuteNonQuery()
        End Using

        VerifyTableExists(dbcnx)

        Using insertCmd As IDbCommand = CreateInsertCommand(dbcnx)
          Dim lineNumber = 0
          Using f As New IO.StreamReader(filePath, fileEncoding, withDetection)
            Dim line As String = f.ReadLine()
            ' Leading separator directives are skipped. When TreatFirstRowAsColumnHeaders is set,
            ' one more line is skipped, and lineNumber is always 0 at that check.
            While line IsNot Nothing AndAlso IsSeparatorDirective(line)
              line = f.ReadLine()
            End While
            If lineNumber = 0 And Me.TreatFirstRowAsColumnHeaders Then
              line = f.ReadLine()
            End If
            While line IsNot Nothing
              ' Cancelling here returns before Commit, so the inserted rows are never committed.
              If cancellationToken.IsCancellationRequested Then
                Return
              End If
              If Not String.IsNullOrEmpty(line.Trim()) And Not line.StartsWith("'") And Not IsSeparatorDirective(line) Then
                Dim values = SplitLine(line, delimiter).ToArray()
                ' Parameters are filled by position. Missing or blank cells become Nothing, and
                ' cells beyond the parameter count are ignored.
                For index As Integer = 0 To insertCmd.Parameters.Count - 1
                  Dim p As IDbDataParameter = DirectCast(insertCmd.Parameters(index), IDbDataParameter)
                  If values.Count > index AndAlso values(index).Trim().Length > 0 Then
                    p.Value = values(index).Trim()
                  Else
                    p.Value = Nothing
                  End If
                Next
                insertCmd.ExecuteNonQuery()
              End If

              line = f.ReadLine()
            End While
            lineNumber += 1
          End Using
        End Using
        transaction.Commit()
      End Using
      dbcnx.Close()
    End Using

    ' This only runs after a completed commit, because both cancellation paths return before
    ' reaching it.
    UpdateSynchronizationData()
  End Sub

End Class

End Namespace
