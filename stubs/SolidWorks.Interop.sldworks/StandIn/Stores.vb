' Stands in for the SolidWorks data behind CustomPropertyManager, Configuration, ConfigurationManager and the
' user preferences (SolidWorks.Interop.sldworks): values that the code sets, kept and handed back.
Imports System.Xml.Linq

Namespace SolidWorks.Interop.sldworks

    ''' <summary>User preferences by kind and id: 0 integer, 1 toggle, 2 double, 3 string, 4 string list.</summary>
    Friend Class PreferenceStore
        Friend Const StringKind As Integer = 3
        Friend Const StringListKind As Integer = 4
        Private ReadOnly _values As New Dictionary(Of String, String)

        Private Function GetValue(kind As Integer, id As Integer) As String
            Dim value As String = Nothing
            _values.TryGetValue(kind & ":" & id, value)
            Return value
        End Function

        Private Sub SetValue(kind As Integer, id As Integer, value As String)
            _values(kind & ":" & id) = value
        End Sub

        Friend Function GetInteger(id As Integer) As Integer
            Dim value = GetValue(0, id)
            Return If(value Is Nothing, 0, Integer.Parse(value, Globalization.CultureInfo.InvariantCulture))
        End Function

        Friend Sub SetInteger(id As Integer, value As Integer)
            SetValue(0, id, value.ToString(Globalization.CultureInfo.InvariantCulture))
        End Sub

        Friend Function GetToggle(id As Integer) As Boolean
            Return GetValue(1, id) = "1"
        End Function

        Friend Sub SetToggle(id As Integer, value As Boolean)
            SetValue(1, id, If(value, "1", "0"))
        End Sub

        Friend Function GetDouble(id As Integer) As Double
            Dim value = GetValue(2, id)
            Return If(value Is Nothing, 0.0, Double.Parse(value, Globalization.CultureInfo.InvariantCulture))
        End Function

        Friend Sub SetDouble(id As Integer, value As Double)
            SetValue(2, id, value.ToString("R", Globalization.CultureInfo.InvariantCulture))
        End Sub

        Friend Function GetString(kind As Integer, id As Integer) As String
            Return If(GetValue(kind, id), String.Empty)
        End Function

        Friend Sub SetString(kind As Integer, id As Integer, value As String)
            SetValue(kind, id, If(value, String.Empty))
        End Sub

        Friend Sub ReadXml(parent As XElement)
            For Each e In parent.Elements("Preference")
                _values(CStr(e.Attribute("key"))) = CStr(e.Attribute("value"))
            Next
        End Sub

        Friend Sub WriteXml(parent As XElement)
            For Each pair In _values
                parent.Add(New XElement("Preference", New XAttribute("key", pair.Key), New XAttribute("value", pair.Value)))
            Next
        End Sub
    End Class

    ''' <summary>Custom properties of a document, a configuration or a cut-list item, in the order they were added.</summary>
    Friend Class PropertyStore
        Implements CustomPropertyManager

        Private Class Entry
            Public Name As String
            Public Type As Integer
            Public Value As String
        End Class

        Private ReadOnly _owner As ModelDocument
        Private ReadOnly _entries As New List(Of Entry)

        Friend Sub New(owner As ModelDocument)
            _owner = owner
        End Sub

        Private Function Find(name As String) As Entry
            Return _entries.FirstOrDefault(Function(e) String.Equals(e.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function GetValue(name As String) As String
            Dim entry = Find(name)
            Return If(entry Is Nothing, String.Empty, entry.Value)
        End Function

        Friend Sub Clear()
            _entries.Clear()
        End Sub

        ''' <summary>A value "$PRP:"name"" links to another property of the same manager.</summary>
        Private Function Resolve(value As String) As String
            If value IsNot Nothing AndAlso value.StartsWith("$PRP:""", StringComparison.OrdinalIgnoreCase) AndAlso value.EndsWith("""") AndAlso value.Length > 7 Then
                Dim linked = Find(value.Substring(6, value.Length - 7))
                Return If(linked Is Nothing, String.Empty, linked.Value)
            End If
            Return value
        End Function

        Private Sub Changed()
            If _owner IsNot Nothing Then _owner.MarkDirty()
        End Sub

        Public Function Add2(FieldName As String, FieldType As Integer, FieldValue As String) As Integer Implements ICustomPropertyManager.Add2
            If String.IsNullOrEmpty(FieldName) OrElse Find(FieldName) IsNot Nothing Then Return 0
            _entries.Add(New Entry With {.Name = FieldName, .Type = FieldType, .Value = If(FieldValue, String.Empty)})
            Changed()
            Return 1
        End Function

        ''' <summary>OverwriteExisting follows swCustomPropertyAddOption_e: 0 only if new, 1 delete and add, 2 replace the value.</summary>
        Public Function Add3(FieldName As String, FieldType As Integer, FieldValue As String, OverwriteExisting As Integer) As Integer Implements ICustomPropertyManager.Add3
            If String.IsNullOrEmpty(FieldName) Then Return 1
            Dim entry = Find(FieldName)
            If entry IsNot Nothing Then
                Select Case OverwriteExisting
                    Case 0
                        Return 1
                    Case 1
                        _entries.Remove(entry)
                        _entries.Add(New Entry With {.Name = FieldName, .Type = FieldType, .Value = If(FieldValue, String.Empty)})
                    Case Else
                        If entry.Type <> FieldType Then Return 2
                        entry.Value = If(FieldValue, String.Empty)
                End Select
            Else
                _entries.Add(New Entry With {.Name = FieldName, .Type = FieldType, .Value = If(FieldValue, String.Empty)})
            End If
            Changed()
            Return 0
        End Function

        Public ReadOnly Property Count As Integer Implements ICustomPropertyManager.Count
            Get
                Return _entries.Count
            End Get
        End Property

        Public Function Delete(FieldName As String) As Integer Implements ICustomPropertyManager.Delete
            Dim entry = Find(FieldName)
            If entry Is Nothing Then Return 1
            _entries.Remove(entry)
            Changed()
            Return 0
        End Function

        Public Sub Get2(FieldName As String, ByRef ValOut As String, ByRef ResolvedValOut As String) Implements ICustomPropertyManager.Get2
            Get3(FieldName, False, ValOut, ResolvedValOut)
        End Sub

        Public Function Get3(FieldName As String, UseCached As Boolean, ByRef ValOut As String, ByRef ResolvedValOut As String) As Boolean Implements ICustomPropertyManager.Get3
            Dim wasResolved As Boolean
            Return Get5(FieldName, UseCached, ValOut, ResolvedValOut, wasResolved) <> 1
        End Function

        ''' <summary>Returns swCustomInfoGetResult_e: 1 when the property is not there, 2 for a resolved value.</summary>
        Public Function Get5(FieldName As String, UseCached As Boolean, ByRef ValOut As String, ByRef ResolvedValOut As String, ByRef WasResolved As Boolean) As Integer Implements ICustomPropertyManager.Get5
            Dim linked As Boolean
            Return Get6(FieldName, UseCached, ValOut, ResolvedValOut, WasResolved, linked)
        End Function

        Public Function Get6(FieldName As String, UseCached As Boolean, ByRef ValOut As String, ByRef ResolvedValOut As String, ByRef WasResolved As Boolean, ByRef LinkToProperty As Boolean) As Integer Implements ICustomPropertyManager.Get6
            Dim entry = Find(FieldName)
            LinkToProperty = False
            If entry Is Nothing Then
                ValOut = String.Empty
                ResolvedValOut = String.Empty
                WasResolved = False
                Return 1
            End If
            ValOut = entry.Value
            ResolvedValOut = Resolve(entry.Value)
            WasResolved = True
            Return 2
        End Function

        Public Function GetAll3(ByRef PropNames As Object, ByRef PropTypes As Object, ByRef PropValues As Object, ByRef Resolved As Object, ByRef PropLink As Object) As Integer Implements ICustomPropertyManager.GetAll3
            PropNames = _entries.Select(Function(e) e.Name).ToArray()
            PropTypes = _entries.Select(Function(e) e.Type).ToArray()
            PropValues = _entries.Select(Function(e) e.Value).ToArray()
            Resolved = _entries.Select(Function(e) Resolve(e.Value)).ToArray()
            PropLink = _entries.Select(Function(e) 0).ToArray()
            Return _entries.Count
        End Function

        Public Function GetNames() As Object Implements ICustomPropertyManager.GetNames
            If _entries.Count = 0 Then Return Nothing
            Return _entries.Select(Function(e) e.Name).ToArray()
        End Function

        Public Function GetType2(FieldName As String) As Integer Implements ICustomPropertyManager.GetType2
            Dim entry = Find(FieldName)
            Return If(entry Is Nothing, 0, entry.Type)
        End Function

        Public Function [Set](FieldName As String, FieldValue As String) As Integer Implements ICustomPropertyManager.Set
            Dim entry = Find(FieldName)
            If entry Is Nothing Then Return 1
            entry.Value = If(FieldValue, String.Empty)
            Changed()
            Return 0
        End Function

        Friend Sub ReadXml(parent As XElement)
            For Each e In parent.Elements("Property")
                _entries.Add(New Entry With {.Name = CStr(e.Attribute("name")), .Type = ReadType(CStr(e.Attribute("type"))), .Value = CStr(e.Attribute("value"))})
            Next
        End Sub

        ''' <summary>
        ''' A property's type as a number (this stand-in's form) or as the Document Manager's member name (its form,
        ''' swDmCustomInfoText); none is text, as the Document Manager stand-in reads it.
        ''' </summary>
        Private Shared Function ReadType(text As String) As Integer
            Dim names As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
                {"swDmCustomInfoUnknown", 0}, {"swDmCustomInfoNumber", 3}, {"swDmCustomInfoDouble", 5},
                {"swDmCustomInfoYesOrNo", 11}, {"swDmCustomInfoText", 30}, {"swDmCustomInfoDate", 64}}
            Dim type As Integer
            If String.IsNullOrEmpty(text) Then Return 30
            If Integer.TryParse(text, type) OrElse names.TryGetValue(text, type) Then Return type
            Throw New FormatException("Unknown custom property type " & text)
        End Function

        Friend Sub WriteXml(parent As XElement)
            For Each entry In _entries
                parent.Add(New XElement("Property", New XAttribute("name", entry.Name), New XAttribute("type", entry.Type), New XAttribute("value", entry.Value)))
            Next
        End Sub
    End Class

    Friend Class ConfigurationItem
        Implements Configuration

        Private ReadOnly _document As ModelDocument
        Friend ReadOnly Properties As PropertyStore
        Friend Material As String = String.Empty
        Friend MaterialDatabase As String = String.Empty
        Friend MaterialValues As Object
        Friend DisplayState As String = String.Empty

        Friend Sub New(document As ModelDocument, name As String)
            _document = document
            Me.Name = name
            Properties = New PropertyStore(document)
        End Sub

        Public Property AlternateName As String = String.Empty Implements IConfiguration.AlternateName

        ''' <summary>The configuration this one derives from; empty for a top-level configuration.</summary>
        Friend ParentName As String = String.Empty

        Public Function GetChildren() As Object Implements IConfiguration.GetChildren
            Dim children = _document.Configurations.Where(Function(c) String.Equals(c.ParentName, Name, StringComparison.OrdinalIgnoreCase)).Cast(Of Object).ToArray()
            Return If(children.Length = 0, Nothing, children)
        End Function

        Public Function GetParent() As Configuration Implements IConfiguration.GetParent
            If String.IsNullOrEmpty(ParentName) Then Return Nothing
            Return _document.FindConfiguration(ParentName)
        End Function

        Public Function ApplyDisplayState(DisplayStateName As String) As Boolean Implements IConfiguration.ApplyDisplayState
            If String.IsNullOrEmpty(DisplayStateName) Then Return False
            DisplayState = DisplayStateName
            Return True
        End Function

        Public Property BOMPartNoSource As Integer = 1 Implements IConfiguration.BOMPartNoSource
        Public Property ChildComponentDisplayInBOM As Integer = 1 Implements IConfiguration.ChildComponentDisplayInBOM

        Public ReadOnly Property CustomPropertyManager As CustomPropertyManager Implements IConfiguration.CustomPropertyManager
            Get
                Return Properties
            End Get
        End Property

        Public Function GetRootComponent() As Object Implements IConfiguration.GetRootComponent
            Return GetRootComponent3(True)
        End Function

        Public Function GetRootComponent3(Resolve As Boolean) As Object Implements IConfiguration.GetRootComponent3
            Dim assembly = TryCast(_document, AssemblyDocument)
            If assembly Is Nothing Then Return Nothing
            Return ComponentItem.Root(assembly, Name)
        End Function

        Public Property Name As String Implements IConfiguration.Name

        Friend Sub ReadXml(e As XElement)
            BOMPartNoSource = If(CType(e.Attribute("bomPartNoSource"), Integer?), 1)
            ChildComponentDisplayInBOM = If(CType(e.Attribute("childComponentDisplayInBom"), Integer?), 1)
            Material = If(CStr(e.Attribute("material")), String.Empty)
            MaterialDatabase = If(CStr(e.Attribute("materialDatabase")), String.Empty)
            DisplayState = If(CStr(e.Attribute("displayState")), String.Empty)
            ParentName = If(CStr(e.Attribute("parent")), String.Empty)
            AlternateName = If(CStr(e.Attribute("alternateName")), String.Empty)
            Dim values = CStr(e.Attribute("materialValues"))
            If Not String.IsNullOrEmpty(values) Then MaterialValues = values.Split(";"c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
            Properties.ReadXml(e)
        End Sub

        Friend Function ToXml() As XElement
            Dim e As New XElement("Configuration", New XAttribute("name", Name), New XAttribute("bomPartNoSource", BOMPartNoSource),
                                  New XAttribute("childComponentDisplayInBom", ChildComponentDisplayInBOM), New XAttribute("material", Material),
                                  New XAttribute("materialDatabase", MaterialDatabase), New XAttribute("displayState", DisplayState),
                                  New XAttribute("parent", ParentName), New XAttribute("alternateName", AlternateName))
            Dim values = TryCast(MaterialValues, Array)
            If values IsNot Nothing Then e.SetAttributeValue("materialValues", String.Join(";", values.Cast(Of Object).Select(Function(v) CDbl(v).ToString("R", Globalization.CultureInfo.InvariantCulture))))
            Properties.WriteXml(e)
            Return e
        End Function
    End Class

    Friend Class ConfigurationManagerItem
        Implements ConfigurationManager

        Private ReadOnly _document As ModelDocument

        Friend Sub New(document As ModelDocument)
            _document = document
        End Sub

        Public ReadOnly Property ActiveConfiguration As Configuration Implements IConfigurationManager.ActiveConfiguration
            Get
                Return _document.ActiveConfig
            End Get
        End Property
    End Class

End Namespace
