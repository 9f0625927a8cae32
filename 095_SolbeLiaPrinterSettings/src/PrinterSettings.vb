' Holds printer configurations under string keys and moves them to and from XML. Saving flattens
' the dictionary into a PrinterSettingsFormat whose Keys and Settings lists run in parallel, so
' index i of one pairs with index i of the other. XmlSerializer then writes that object either to
' a whole file (Save) or into the first element with a given tag in an existing XML file
' (SaveXml). Loading reverses the path: the format is deserialized first. Only when that succeeds
' are the current entries cleared and disposed, and the pairs re-added through LoadFormat. Every
' path builds its serializer through GetSerializer.
Imports System.IO

<Serializable()> _
Public Class PrinterSettingsFormat

    ''' <summary>
    ''' Keys and Settings are matched by position. LoadFormat reads Settings(i) as the entry for
    ''' Keys(i), so both lists must have the same length and order.
    ''' </summary>
    Private _keys As New ArrayList()
    Private _settings As New ArrayList()

    Public Property Keys() As ArrayList
        Get
            Return _keys
        End Get
        Set(ByVal Value As ArrayList)
            _keys = Value
        End Set
    End Property

    Public Property Settings() As ArrayList
        Get
            Return _settings
        End Get
        Set(ByVal Value As ArrayList)
            _settings = Value
        End Set
    End Property

End Class

''' <summary>
''' With no class interface generated, COM clients reach this class only through the interfaces it
''' implements.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class PrinterSettings
    Implements IPrinterSettings
    Implements IDisposable

#Region "Variables and Properties"
    ''' <summary>
    ''' The live settings, keyed by caller-chosen names. Clear and Dispose dispose each non-null
    ''' entry before emptying the dictionary.
    ''' </summary>
    <Xml.Serialization.XmlArrayItem(GetType(PrinterSettingsWrapper))> _
    Private _settings As New SettingsDictionary()
    Private _printersEnabled As Boolean = True
    Public Property PrintersEnabled() As Boolean Implements IPrinterSettings.PrintersEnabled
        Get
            Return _printersEnabled
        End Get
        Set(value As Boolean)
            _printersEnabled = value
        End Set
    End Property
#End Region

    Public Sub Clear() Implements IPrinterSettings.Clear
        For Each setting As PrinterSettingsWrapper In _settings.Values
            If (Not setting Is Nothing) Then
                setting.Dispose()
            End If
        Next
        _settings.Clear()
    End Sub

    Public Function GetInstalledPrinters() As String() Implements SolbeLia.PrinterSettings.IPrinterSettings.GetInstalledPrinters
        Dim printers() As String
        Dim printerStrings As System.Drawing.Printing.PrinterSettings.StringCollection = System.Drawing.Printing.PrinterSettings.InstalledPrinters
        ' ReDim to Count - 1 gives exactly Count slots. With no printers installed the bound is
        ' -1, which yields an empty array.
        ReDim printers(printerStrings.Count - 1)
        printerStrings.CopyTo(printers, 0)
        Return printers
    End Function

    Public Sub Add(ByVal key As String) Implements IPrinterSettings.Add
        ' Adding an existing key does nothing, so the stored settings are kept rather than reset
        ' to defaults.
        If _settings.ContainsKey(key) Then
            Exit Sub
        End If
        Dim setting As New PrinterSettingsWrapper()
        ' A new framework PrinterSettings starts from the defaults of the system's default
        ' printer.
        setting.PrinterSettings = New System.Drawing.Printing.PrinterSettings()
        _settings(key) = setting
    End Sub

    Public ReadOnly Property Item(ByVal key As String) As PrinterSettingsWrapper
        Get
            ' This uses the dictionary indexer, so an unknown key throws KeyNotFoundException
            ' instead of returning Nothing.
            Return _settings(key)
        End Get
    End Property

    Public Sub Remove(ByVal key As String) Implements IPrinterSettings.Remove
        ' Missing keys are ignored, and the removed entry is not disposed by this method.
        If (_settings.ContainsKey(key)) Then
            _settings.Remove(key)
        End If
    End Sub

    Public ReadOnly Property TempDirectory() As String Implements IPrinterSettings.TempDirectory
        Get
            Return My.Computer.FileSystem.SpecialDirectories.Temp
        End Get
    End Property

    Public ReadOnly Property AllUsersApplicationDataPath() As String Implements IPrinterSettings.AllUsersApplicationDataPath
        Get
            Return My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData
        End Get
    End Property

    Public ReadOnly Property UserApplicationDataPath() As String Implements IPrinterSettings.UserApplicationDataPath
        Get
            Return My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData
        End Get
    End Property

    Public ReadOnly Property MyDocumentsPath() As String
        Get
            Return My.Computer.FileSystem.SpecialDirectories.MyDocuments
        End Get
    End Property

#Region "XML Serialization"
    Private Function GetSerializer() As System.Xml.Serialization.XmlSerializer
        ' PrinterSettingsFormat is the root type. ArrayList and PrinterSettingsWrapper are listed
        ' as extra types because the format's untyped ArrayLists hold wrapper objects the
        ' serializer could not otherwise discover.
        Dim extraTypes(0 To 1) As Type
        extraTypes.SetValue(GetType(ArrayList), 0)
        extraTypes.SetValue(GetType(PrinterSettingsWrapper), 1)
        Dim x As New System.Xml.Serialization.XmlSerializer(GetType(PrinterSettingsFormat), extraTypes)
        Return x
    End Function

    Public Sub PrintKeys()
        For Each key As String In _settings.Keys
            Debug.WriteLine(key)
        Next
    End Sub

    Public Function LoadXml(ByVal path As String, ByVal sectionName As String) As Boolean Implements IPrinterSettings.LoadXml
        Dim serializationStream As MemoryStream = New MemoryStream
        Dim doc As New Xml.XmlDocument
        ' With no resolver, external DTDs and entities referenced by the file are not fetched
        ' during Load.
        doc.XmlResolver = Nothing

        doc.Load(path)
        Dim format As PrinterSettingsFormat = Nothing
        ' Only the first element named sectionName is used. For example, with sectionName
        ' "printers" and a file holding
        ' <printers><PrinterSettingsFormat>...</PrinterSettingsFormat></printers>, the inner
        ' element is what gets deserialized.
        Dim nodes As Xml.XmlNodeList = doc.GetElementsByTagName(sectionName)
        Dim isSuccess As Boolean = False
        ' If no element matches, isSuccess stays False and the method returns without touching the
        ' current settings.
        If nodes.Count > 0 Then
            Dim node As System.Xml.XmlNode = nodes(0)
            If node.HasChildNodes Then
                Dim child As System.Xml.XmlNode = node.ChildNodes(0)
                Dim doc2 As New System.Xml.XmlDocument()
                ' The section's first child, with its whole subtree, becomes the root of a
                ' separate document that is handed to the serializer.
                Dim dstNode As Xml.XmlNode = doc2.ImportNode(child, True)
                doc2.AppendChild(dstNode)
                doc2.Save(serializationStream)
                ' Rewinding lets Deserialize read the saved document from its start.
                serializationStream.Position = 0

                Dim s As System.Xml.Serialization.XmlSerializer = GetSerializer()
                Dim o As Object = Nothing
                Try
                    o = s.Deserialize(serializationStream)
                    format = CType(o, PrinterSettingsFormat)
                    isSuccess = True
                Catch ex As Exception
                    isSuccess = False
                End Try


            Else
                isSuccess = False
            End If
        End If
        If (Not isSuccess) Then
            Return isSuccess
        End If

        If (Not serializationStream Is Nothing) Then
            serializationStream.Close()
            serializationStream.Dispose()
            serializationStream = Nothing
        End If
        ' Existing entries are cleared and disposed only after deserialization succeeded, so a
        ' failed load leaves the current settings intact.
        Clear()
        LoadFormat(format)

        Return isSuccess
    End Function
    Public Function SaveXml(ByVal path As String, ByVal sectionName As String) As Boolean Implements IPrinterSettings.SaveXml

        'create a PrinterSettingsFormat object
        Dim settingsFormat As PrinterSettingsFormat = GetFormat()

        'next save the settingsFormat object into a xml node
        Dim s As Xml.Serialization.XmlSerializer = GetSerializer()

        Dim serializationStream As MemoryStream = New MemoryStream
        Dim writer As StreamWriter = New StreamWriter(serializationStream)

        Dim isSerialized As Boolean = False
        Try
            s.Serialize(writer, settingsFormat)
            isSerialized = True
        Catch ex As Exception
            If (Not writer Is Nothing) Then
                writer.Close()
                writer.Dispose()
                writer = Nothing
            End If

            If (Not serializationStream Is Nothing) Then
                serializationStream.Close()
                serializationStream.Dispose()
                serializationStream = Nothing
            End If

            Return False
        End Try


        ' The serialized text is read back line by line and rejoined with newlines. It is then
        ' parsed into a document whose root element is grafted into the target file.
        serializationStream.Position = 0
        Dim reader As StreamReader = New StreamReader(serializationStream)
        Dim text As String = ""
        While (Not reader.EndOfStream)
            text += reader.ReadLine & vbNewLine
        End While

        'now load the xml into a xml node
        Dim doc As New Xml.XmlDocument()
        Try
            doc.LoadXml(text)
        Catch ex As Exception
            If (Not writer Is Nothing) Then
                writer.Close()
                writer.Dispose()
                writer = Nothing
            End If

            If (Not serializationStream Is Nothing) Then
                serializationStream.Close()
                serializationStream.Dispose()
                serializationStream = Nothing
            End If

            Return False
        End Try

        Dim doc2 As New Xml.XmlDocument()
        doc2.XmlResolver = Nothing
        ' The target file must already exist and be well-formed XML. Its content outside the
        ' section survives the later Save.
        doc2.Load(path)

        Dim nodes As Xml.XmlNodeList = doc2.GetElementsByTagName(sectionName)
        If nodes.Count > 0 Then
            If (nodes(0).ChildNodes.Count > 0) Then
                ' RemoveAll drops the section's children and its attributes, so afterwards the
                ' section holds only the new format element.
                nodes(0).RemoveAll()
            End If
            ' ImportNode copies the element into doc2 first, because a node owned by another
            ' document cannot be appended directly.
            Dim dstNode As Xml.XmlNode = doc2.ImportNode(doc.DocumentElement, True)
            nodes(0).AppendChild(dstNode)

            doc2.Save(path)
        End If


        If (Not serializationStream Is Nothing) Then
            serializationStream.Close()
            serializationStream.Dispose()
            serializationStream = Nothing
        End If

        If (Not writer Is Nothing) Then
            writer.Close()
            writer.Dispose()
            writer = Nothing
        End If

        ' Returns True only when the section existed and was written. A missing section leaves the
        ' file unchanged and returns False.
        Return nodes.Count > 0
    End Function
#End Region

#Region "File Serialization"
    Public Function Load(ByVal path As String) As Boolean Implements IPrinterSettings.Load
        Dim s As System.Xml.Serialization.XmlSerializer = Nothing
        Dim fs As FileStream = Nothing
        Dim format As PrinterSettingsFormat = Nothing
        Dim isSuccess As Boolean = True

        Try
            s = GetSerializer()
            ' FileMode.Open requires an existing file. A missing path or malformed content lands
            ' in the catch and sets isSuccess to False.
            fs = New FileStream(path, FileMode.Open)
            Dim o As Object = s.Deserialize(fs)
            format = CType(o, PrinterSettingsFormat)
        Catch ex As Exception
            isSuccess = False
        End Try

        ' The stream is closed on both success and failure before the result is examined.
        If (Not fs Is Nothing) Then
            fs.Close()
            fs.Dispose()
            fs = Nothing
        End If

        If Not isSuccess Then
            Return False
        End If
        ' As in LoadXml, prior entries are replaced only after a successful read.
        Clear()
        LoadFormat(format)
        Return True
    End Function

    Public Function Save(ByVal path As String) As Boolean Implements IPrinterSettings.Save
        Dim s As System.Xml.Serialization.XmlSerializer = Nothing
        Dim fs As FileStream = Nothing
        Dim isSuccess As Boolean = True
        Dim formatter As PrinterSettingsFormat = GetFormat()

        Try
            s = GetSerializer()
            ' FileMode.Create overwrites any existing file at path, or creates it.
            fs = New FileStream(path, FileMode.Create)
            s.Serialize(fs, formatter)
        Catch ex As Exception
            isSuccess = False
        End Try

        If (Not fs Is Nothing) Then
            fs.Close()
            fs.Dispose()
            fs = Nothing
        End If

        If Not isSuccess Then
            Return False
        End If

        Return True
    End Function
#End Region

#Region "Internal functions"
    Private Sub LoadFormat(ByVal format As PrinterSettingsFormat)
        ' Keys(i) is paired with Settings(i). A Settings list shorter than Keys would throw an
        ' index error here.
        For i As Integer = 0 To (format.Keys.Count - 1)
            Dim key As String = format.Keys(i)
            Dim setting As PrinterSettingsWrapper = format.Settings(i)
            ' A failure in InitSettingsByProperties is swallowed so one bad entry does not stop
            ' the rest from loading. The entry is still added.
            Try
                setting.InitSettingsByProperties()
            Catch ex As Exception
            End Try
            ' Dictionary.Add throws on a duplicate key, so a format listing the same key twice
            ' aborts the load partway through.
            _settings.Add(key, setting)
        Next
    End Sub

    Private Function GetFormat() As PrinterSettingsFormat
        Dim format As New PrinterSettingsFormat()
        ' Both arrays are sized to the key count. With an empty dictionary the upper bound is -1
        ' and both arrays come out empty.
        Dim keys(0 To _settings.Keys.Count - 1) As String
        Dim settingsArray(0 To _settings.Keys.Count - 1) As PrinterSettingsWrapper
        Dim i As Integer = 0
        ' Filling both arrays in one pass keeps each key at the same index as its setting. For
        ' example, keys "A" and "B" give Keys {A, B} and Settings {entry A, entry B}, which
        ' LoadFormat depends on.
        For Each key As String In _settings.Keys
            keys.SetValue(key, i)
            settingsArray.SetValue(_settings.Item(key), i)
            i = i + 1
        Next
        format.Keys = New ArrayList(keys)
        format.Settings = New ArrayList(settingsArray)
        Return format
    End Function
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' This guard makes a repeated Dispose call do nothing.
        If Not Me.disposedValue Then
            If disposing Then
                For Each setting As PrinterSettingsWrapper In _settings.Values
                    If (Not setting Is Nothing) Then
                        setting.Dispose()
                        setting = Nothing
                    End If
                Next
                _settings.Clear()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose, IPrinterSettings.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

''' <summary>
''' A named dictionary type for the settings map, mapping each key to its wrapper.
''' </summary>
<Serializable()> _
Public Class SettingsDictionary
    Inherits Dictionary(Of String, PrinterSettingsWrapper)
End Class
