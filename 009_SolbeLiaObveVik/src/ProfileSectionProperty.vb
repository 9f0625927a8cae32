' Binds one attribute of a section's XML element to a reflected property, and turns the raw
' attribute text into display and runtime strings. The Create factory chooses a subclass from the
' property's type, and the constructor reads the metadata attributes once. Writes go through
' Expression, which either writes at once or registers undo/redo callbacks; either way
' OnValueChanged notifies listeners and the owning section. Value and Preview run the stored text
' through EnumerateValueParts, which replaces GUID placeholders with feature settings and
' "$env:NAME;" tokens with profile environment values. Both getters refresh _cachedValue, which
' CachedValue reads.
Imports System.ComponentModel
Imports System.Linq.Expressions
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
    Partial Public Class ProfileSectionProperty

        Public ReadOnly Property IsHiddenInEditor As Boolean
        Public ReadOnly Property IsNullable As Boolean

        Public ReadOnly Property Section As ProfileSection
        Public ReadOnly Property Element As XElement
        Public ReadOnly Property PropertyInfo As PropertyInfo
        Public ReadOnly Property PropertyAttribute As ProfileSectionPropertyAttribute
        ''' <summary>
        ''' Overridden by reference-style subclasses; in this base class it is always False.
        ''' </summary>
        Public Overridable ReadOnly Property IsProfileSectionReference As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overridable ReadOnly Property ReferencedSectionType As Type
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property Description As String
        Public ReadOnly Property GroupName As String

        ''' <summary>
        ''' The XML attribute this property reads and writes. The constructor sets it to the
        ''' attribute's Alias, or to the reflected property name when no alias is given.
        ''' </summary>
        Protected Overridable ReadOnly Property AttributeName As String

        Public Event PreviewChanged As EventHandler
        Public Event ValueChanged As EventHandler

        ''' <summary>
        ''' The reflected property must carry a ProfileSectionPropertyAttribute, directly or
        ''' inherited. Otherwise First throws on the empty sequence and the object is never built.
        ''' </summary>
        Friend Sub New(section As ProfileSection, element As XElement, propertyInfo As PropertyInfo, isNullable As Boolean)
            Me._section = section
            Me._propertyInfo = propertyInfo
            Me._element = element
            Me._propertyAttribute = DirectCast(Me._propertyInfo.GetCustomAttributes(GetType(ProfileSectionPropertyAttribute), True).First, ProfileSectionPropertyAttribute)
            If String.IsNullOrEmpty(Me._propertyAttribute.Alias) Then
                Me._attributeName = Me._propertyInfo.Name
            Else
                Me._attributeName = Me._propertyAttribute.Alias
            End If
            ' DisplayName and Description are looked up without inheritance and both fall back to
            ' the property name. The group falls back to "Properties". HideInEditorAttribute is
            ' looked up with inheritance.
            Dim displayNameAttribs = Me._propertyInfo.GetCustomAttributes(GetType(DisplayNameAttribute), False)
            If displayNameAttribs.Count = 0 Then
                Me._displayName = Me._propertyInfo.Name
            Else
                Me._displayName = DirectCast(displayNameAttribs.First, DisplayNameAttribute).DisplayName
            End If

            Dim descriptionAttribs = Me._propertyInfo.GetCustomAttributes(GetType(DescriptionAttribute), False)
            If descriptionAttribs.Count = 0 Then
                Me._description = Me._propertyInfo.Name
            Else
                Me._description = DirectCast(descriptionAttribs.First, DescriptionAttribute).Description
            End If
            Dim groupAttribs = Me._propertyInfo.GetCustomAttributes(GetType(PropertyCategoryAttribute), False)
            If groupAttribs.Count = 0 Then
                Me._groupName = "Properties"
            Else
                Me._groupName = DirectCast(groupAttribs.First, PropertyCategoryAttribute).Category
            End If

            If Me._propertyInfo.GetCustomAttributes(GetType(HideInEditorAttribute), True).FirstOrDefault Is Nothing = False Then
                Me._isHiddenInEditor = True
            End If

            'Nullable
            Me._isNullable = isNullable

        End Sub

        ''' <summary>
        ''' Order of notification: ValueChanged, then PreviewChanged, then the owning section. A
        ''' section handler therefore runs after every per-property subscriber has seen the change.
        ''' </summary>
        Protected Overridable Sub OnValueChanged(e As EventArgs)

            RaiseEvent ValueChanged(Me, e)

            RaiseEvent PreviewChanged(Me, e)
            Section.OnPropertyChanged(Me)
        End Sub

        ''' <summary>
        ''' Reverses EncryptValue by Base64-decoding and reading the bytes as UTF-16. Text that is
        ''' not valid Base64 makes FromBase64String throw, and that text is returned unchanged.
        ''' </summary>
        Private Function DecryptValue(value As String) As String
            Try
                Dim bytes() As Byte = Convert.FromBase64String(value)
                Return Encoding.Unicode.GetString(bytes)
            Catch ex As Exception
                Return value
            End Try
        End Function

        ''' <summary>
        ''' Stores the UTF-16 bytes of the text as Base64. For example, "A" becomes bytes 41 00,
        ''' which is "QQA=".
        ''' </summary>
        Private Function EncryptValue(value As String) As String
            Return Convert.ToBase64String(Encoding.Unicode.GetBytes(value))
        End Function

        ''' <summary>
        ''' Routes values through the Base64 helpers, so the XML attribute holds the encoded form
        ''' while callers see plain text. Writes still go through Expression's undo handling.
        ''' </summary>
        Public Property EncryptedExpression As String
            Get
                Return DecryptValue(Me.Expression)
            End Get
            Set(value As String)
                Me.Expression = EncryptValue(value)
            End Set
        End Property

        ''' <summary>
        ''' The raw attribute text, placeholders included. Value and Preview are derived from it.
        ''' </summary>
        Public Property Expression As String
            Get
                Return Me._section.AttributeValue(AttributeName, Me._element)
            End Get
            Set(value As String)

                ' Writing the current value again is a no-op, so neither events nor undo entries
                ' are produced.
                Dim previous = Me._section.AttributeValue(AttributeName, Me._element)
                If previous = value Then
                    Exit Property
                End If

                ' Without a root profile or undo manager, the attribute is written and events fire
                ' at once. Otherwise the setter writes nothing itself: the new value only reaches
                ' the XML through the first callback of the undo unit.
                Dim manager = Me.UndoManager
                If manager Is Nothing Then
                    Me._section.AttributeValue(AttributeName, Me._element) = value
                    OnValueChanged(EventArgs.Empty)
                Else
                    ' Section id, profile and old value are captured now, so the callbacks do not
                    ' depend on later state of this object.
                    Dim sectionName = Me._section.Id
                    Dim profile = Me._section.RootSection.Profile
                    Dim oldValue = previous
                    Dim propertyDisplayName = Me.DisplayName

                    Dim text = $"Change {propertyDisplayName} in {Me.Section.DisplayName}"
                    manager.Add(New SolbeLia.Library.Application.CallbackUndoUnit(Me, text,
                                                     Sub()
                                                         ' Looks the section up again by id in the profile's
                                                         ' root, so the callback acts on whichever section
                                                         ' holds that id when it runs. If none is found, it
                                                         ' falls back to the section captured at
                                                         ' construction.
                                                         Dim targetSection = profile.Root.FindChild(sectionName, False)
                                                         If targetSection Is Nothing Then targetSection = Me._section
                                                         targetSection.AttributeValue(AttributeName, Me._element) = value
                                                         OnValueChanged(EventArgs.Empty)
                                                     End Sub,
                                                     Sub()
                                                         ' Mirror of the first callback: it writes the
                                                         ' captured old value and raises the same change
                                                         ' notifications.
                                                         Dim targetSection = profile.Root.FindChild(sectionName, False)
                                                         If targetSection Is Nothing Then targetSection = Me._section
                                                         targetSection.AttributeValue(AttributeName, Me._element) = oldValue
                                                         OnValueChanged(EventArgs.Empty)
                                                     End Sub))
                End If

            End Set
        End Property

        ''' <summary>
        ''' Null-conditional chain: Nothing when the section has no root section or the root has no
        ''' profile.
        ''' </summary>
        Public ReadOnly Property UndoManager As SolbeLia.Library.Application.UndoManager
            Get
                Return Me._section.RootSection?.Profile?.UndoManager
            End Get
        End Property

        ''' <summary>
        ''' Resolves placeholders using the property's own CanContainPasswordEnviromentVariable
        ''' flag, so environment values may be looked up as secrets. Preview always passes False
        ''' instead.
        ''' </summary>
        Public Property Value As String
            Get
                Dim sb As New StringBuilder
                EnumerateValueParts(Sub(stringValue) sb.Append(stringValue),
                                   Sub(settingFeature, format)
                                       ' The setting callback is only invoked with a found
                                       ' setting; this guard just skips a null argument.
                                       If settingFeature Is Nothing Then Exit Sub
                                       ' AppendFormat sends the setting object itself to
                                       ' ValueFormatProvider. A format such as "{0:not}" is
                                       ' therefore interpreted by Format rather than by the
                                       ' setting's ToString.
                                       sb.AppendFormat(ValueFormatProvider.Instance, format, settingFeature)
                                   End Sub,
                                   Sub(variableString, variableName, canBeSecret)
                                       Dim profile = Me.Section.RootSection?.Profile
                                       ' With no profile available, the token is copied back as
                                       ' "$env:NAME". The terminating semicolon is not part of
                                       ' variableString, so it is dropped.
                                       If profile Is Nothing Then
                                           sb.Append(variableString)
                                       Else
                                           sb.Append(profile.GetEnv(variableName, canBeSecret))
                                       End If
                                   End Sub)
                _cachedValue = sb.ToString
                Return sb.ToString
            End Get
            Set(value As String)
                ' Clears the cache before writing, so the next CachedValue read recomputes Value
                ' from the new expression.
                _cachedValue = Nothing
                Me.Expression = value
            End Set
        End Property

        ''' <summary>
        ''' Singleton formatter used by Value and Preview. GetFormat returns itself for
        ''' ICustomFormatter, so every placeholder passed to AppendFormat ends up in Format.
        ''' </summary>
        Public Class ValueFormatProvider
            Implements IFormatProvider, ICustomFormatter

            Private Sub New()
            End Sub

            Private Shared ReadOnly _instance As New ValueFormatProvider

            Public Shared ReadOnly Property Instance As ValueFormatProvider
                Get
                    Return ValueFormatProvider._instance
                End Get
            End Property

            Public Function GetFormat(formatType As Type) As Object Implements IFormatProvider.GetFormat
                If formatType Is GetType(ICustomFormatter) Then
                    Return Me
                End If
                Return Nothing
            End Function

            ''' <summary>
            ''' Only the "not" format on a Boolean-typed setting is special. Every other case
            ''' formats the setting's Value through HandleOtherFormats.
            ''' </summary>
            Public Function Format(format1 As String, arg As Object, formatProvider As IFormatProvider) As String Implements ICustomFormatter.Format
                Dim setting = TryCast(arg, FeatureSettingSection)
                If setting Is Nothing Then
                    Return HandleOtherFormats(format1, arg)
                End If
                Select Case format1
                    Case "not"
                        If setting.Type Is GetType(Boolean) Then
                            Dim value = False
                            ' TryParse leaves value False on unparsable text, so "true" gives
                            ' "False", while "yes" or an empty string gives "True". The output
                            ' uses invariant casing.
                            Boolean.TryParse(setting.Value, value)
                            Return (Not value).ToString(System.Globalization.CultureInfo.InvariantCulture)
                        End If
                    Case Else
                End Select

                Return HandleOtherFormats(format1, setting.Value)
            End Function

            ''' <summary>
            ''' IFormattable values honour the format with the current culture; other objects use
            ''' ToString, and Nothing becomes an empty string.
            ''' </summary>
            Private Function HandleOtherFormats(format1 As String, arg As Object) As String
                If TypeOf arg Is IFormattable Then
                    Return DirectCast(arg, IFormattable).ToString(format1, System.Globalization.CultureInfo.CurrentCulture)
                ElseIf arg IsNot Nothing Then
                    Return arg.ToString()
                Else
                    Return String.Empty
                End If
            End Function
        End Class


        Public Delegate Sub StringValueCallback(stringValue As String)
        Public Delegate Sub SettingCallback(setting As FeatureSettingSection, format As String)
        Public Delegate Sub EnvironmentVariableCallback(variableString As String, variableName As String, canContainPassword As Boolean)
        ''' <summary>
        ''' Splits Expression into literal runs, setting placeholders and environment tokens,
        ''' calling one callback per part in text order. For example, "a{G:x}b$env:HOME;c" with G a
        ''' valid GUID yields "a", setting G with "{0:x}", "b", variable "$env:HOME"/"HOME", then
        ''' "c". An empty expression produces no callbacks at all.
        ''' </summary>
        Public Sub EnumerateValueParts(onStringValue As StringValueCallback,
                                       onSetting As SettingCallback,
                                       onEnvironmentVariable As EnvironmentVariableCallback)
            Dim expressionText = Me.Expression
            Dim startIndex As Integer = 0
            Dim i As Integer = 0

            Do While i < expressionText.Length
                Dim c = expressionText.Chars(i)
                If c = "{"c Then
                    ' Only the first "}" after the brace closes a placeholder. An unmatched "{"
                    ' falls through and stays part of the literal run.
                    Dim endIndex = expressionText.IndexOf("}"c, i + 1)
                    If endIndex >= 0 Then
                        Dim contentStart = i
                        Dim entry As String = expressionText.Substring(contentStart + 1, endIndex - contentStart - 1)
                        Dim formatSepIndex As Integer = entry.IndexOf(":"c)
                        Dim format As String = "{0}"
                        ' Text after the first colon becomes a composite format. "{G:not}" becomes
                        ' "{0:not}", and a placeholder without a colon uses "{0}".
                        If formatSepIndex >= 0 Then
                            format = entry.Substring(formatSepIndex + 1)
                            format = $"{{0:{format}}}"
                            entry = entry.Substring(0, formatSepIndex)
                        End If

                        Dim parsedGuid As Guid = Nothing
                        ' Braces whose content is not a GUID are ordinary text: only i advances,
                        ' so the whole "{...}" stays in the pending literal. In "{{G}}" the outer
                        ' "{" is emitted as literal before the inner placeholder.
                        If Guid.TryParse(entry, parsedGuid) = False Then
                            i = i + 1
                            Continue Do
                        End If

                        ' Flushes the literal text between the end of the previous token and this
                        ' brace before the placeholder is handled.
                        onStringValue(expressionText.Substring(startIndex, i - startIndex))
                        Dim setting As FeatureSettingSection

                        ' For a section created by a feature that sits under an
                        ' ExternalFeatureSection, an id not present in the root is mapped through
                        ' that section's GetReplacedId before lookup.
                        If Me.Section.CreatedByFeature IsNot Nothing Then
                            Dim refSection = Me.Section.CreatedByFeature.FindParent(Of ExternalFeatureSection)
                            If refSection IsNot Nothing Then
                                If Me.Section.Root.SectionExists(entry) = False Then
                                    entry = refSection.GetReplacedId(entry)
                                End If


                            End If

                        End If
                        setting = Me.Section.Root.FindChild(Of FeatureSettingSection)(entry)

                        If setting Is Nothing Then
                            ' An unresolved id is written back as "{id}" without its format part,
                            ' so "{G:x}" with no matching setting becomes "{G}".
                            onStringValue($"{{{entry}}}")
                        Else
                            onSetting(setting, format)
                        End If


                        ' Resumes scanning just past the closing brace, and the next literal run
                        ' starts there.
                        startIndex = endIndex + 1
                        i = startIndex

                        Continue Do
                    End If
                End If

                If c = "$"c Then
                    Dim endIndex = expressionText.IndexOf(":"c, i + 1)
                    ' Matches "$env:" case-insensitively. The first colon after "$" must sit
                    ' exactly four characters on, so "$ENV:PATH;" matches while "$e:nv:" does not.
                    If endIndex = i + 4 AndAlso String.Compare(expressionText, i, "$env:", 0, 5, StringComparison.OrdinalIgnoreCase) = 0 Then
                        ' A token needs a terminating ";". Without one, the "$" is left as literal
                        ' text and scanning continues one character later.
                        Dim varEndIndex = expressionText.IndexOf(";"c, endIndex + 1)
                        If varEndIndex >= 0 Then
                            onStringValue(expressionText.Substring(startIndex, i - startIndex))
                            ' variableString keeps the "$env:" prefix but not the ";". The
                            ' variable name is the text after the five-character prefix.
                            Dim variableString = expressionText.Substring(i, varEndIndex - i)
                            Dim varname As String = variableString.Substring(5)


                            onEnvironmentVariable(variableString, varname, Me.PropertyAttribute.CanContainPasswordEnviromentVariable)


                            startIndex = varEndIndex + 1
                            i = startIndex
                            Continue Do
                        End If
                    End If
                End If

                i = i + 1
            Loop

            ' Emits any text after the last token. When the expression ends exactly on a token,
            ' nothing more is emitted.
            If startIndex < expressionText.Length Then onStringValue(expressionText.Substring(startIndex, expressionText.Length - startIndex))

        End Sub

        Private _cachedValue As String
        ''' <summary>
        ''' Same expansion as Value, except environment lookups always pass False for the secret
        ''' flag, so the preview never requests secret variables.
        ''' </summary>
        Public ReadOnly Property Preview As String
            Get

                Dim sb As New StringBuilder
                EnumerateValueParts(Sub(stringValue) sb.Append(stringValue),
                                   Sub(settingFeature, format)
                                       If settingFeature Is Nothing Then Exit Sub
                                       sb.AppendFormat(ValueFormatProvider.Instance, format, settingFeature)
                                   End Sub,
                                   Sub(variableString, variableName, canBeSecret)
                                       Dim profile = Me.Section.RootSection?.Profile
                                       If profile Is Nothing Then
                                           sb.Append(variableString)
                                       Else
                                           sb.Append(profile.GetEnv(variableName, False))
                                       End If
                                   End Sub)
                _cachedValue = sb.ToString
                Return sb.ToString
            End Get
        End Property


        ''' <summary>
        ''' CachedValue recomputes Value on its first read and whenever the cache is Nothing.
        ''' Afterwards it returns the last string stored by Value, Preview or this getter.
        ''' </summary>
        Private _hasBeenRead As Boolean = False
        Public ReadOnly Property CachedValue As String
            Get
                If _hasBeenRead = False OrElse Me._cachedValue Is Nothing Then
                    _hasBeenRead = True
                    Me._cachedValue = Me.Value
                End If
                Return Me._cachedValue
            End Get
        End Property

        ''' <summary>
        ''' Delegated to the owning section, which decides the choices for this property.
        ''' </summary>
        Public Overridable ReadOnly Property PotentialValues As IEnumerable(Of Object)
            Get
                Return Me.Section.GetPotentialValuesFor(Me)
            End Get
        End Property

        Public Overridable ReadOnly Property IsMultipleChoiceProperty As Boolean
            Get
                ' True only when the property attribute is an IsMultipleChoicePropertyAttribute
                ' (or derives from it).
                Return TypeOf Me.PropertyAttribute Is IsMultipleChoicePropertyAttribute
            End Get
        End Property

        Public Overridable ReadOnly Property IsPassword As Boolean
            Get
                Return Me.PropertyAttribute.IsPassword
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me._propertyInfo.Name
        End Function

        ''' <summary>
        ''' String, Type, FileInfo and DirectoryInfo properties, and parent-reference properties,
        ''' get dedicated subclasses with isNullable False. All others get a generic class chosen
        ''' from the type, with Nullable(Of T) unwrapped first.
        ''' </summary>
        Friend Shared Function Create(section As ProfileSection, element As XElement, prop As PropertyInfo) As ProfileSectionProperty
            Dim tipe = prop.PropertyType

            If tipe Is GetType(String) Then
                Return New ProfileSectionStringProperty(section, element, prop, False)
            ElseIf tipe Is GetType(Type) Then
                Return New ProfileSectionSystemTypeProperty(section, element, prop, False)
            ElseIf tipe Is GetType(System.IO.FileInfo) Then
                Return New ProfileSectionFileInfoProperty(section, element, prop, False)
            ElseIf tipe Is GetType(System.IO.DirectoryInfo) Then
                Return New ProfileSectionDirectoryInfoProperty(section, element, prop, False)
            ElseIf prop.GetCustomAttributes(GetType(IsParentSectionReferenceAttribute), True).Count > 0 Then
                Return New ProfileSectionParentReferenceProperty(section, element, prop, False)
            End If

            Dim isNullable As Boolean = False

            If tipe.IsGenericType Then
                ' Nullable(Of T) is unwrapped only to choose the template and set isNullable. For
                ' Integer?, tipe becomes Integer, and isNullable is True.
                If tipe.GetGenericTypeDefinition Is GetType(Nullable(Of )) Then
                    tipe = tipe.GetGenericArguments.First
                    isNullable = True
                End If
            End If


            Dim propTypeTemplate As Type
            If GetType(ProfileSection).IsAssignableFrom(tipe) Then

                propTypeTemplate = GetType(ProfileSectionReferenceProperty(Of))
            ElseIf GetType([Enum]).IsAssignableFrom(tipe) Then
                propTypeTemplate = GetType(ProfileSectionEnumProperty(Of))
            Else
                propTypeTemplate = GetType(TypedProfileSectionProperty(Of))
            End If

            ' The generic argument is the declared property type, not the unwrapped one, so
            ' Integer? yields TypedProfileSectionProperty(Of Integer?).
            Dim propType = propTypeTemplate.MakeGenericType(prop.PropertyType)
            ' Looks up the non-public instance constructor taking (ProfileSection, XElement,
            ' PropertyInfo, Boolean) and invokes it with the computed isNullable.
            Return DirectCast(propType.GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {GetType(ProfileSection), GetType(XElement), GetType(PropertyInfo), GetType(Boolean)}, Nothing).Invoke(New Object() {section, element, prop, isNullable}), ProfileSectionProperty)

        End Function

        Public Event PotentialValuesChanged As EventHandler
        Friend Sub RaisePotentialValuesChanged()
            RaiseEvent PotentialValuesChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Reads CachedValue only for its side effect of filling the cache.
        ''' </summary>
        Friend Overridable Sub CacheValue()
            Dim temp = Me.CachedValue
        End Sub
    End Class

    Public Class ProfileSectionStringProperty
        Inherits TypedProfileSectionProperty(Of String)

        Friend Sub New(parent As ProfileSection, element As XElement, propertyInfo As PropertyInfo, isNullable As Boolean)
            MyBase.New(parent, element, propertyInfo, isNullable)
        End Sub

        ''' <summary>
        ''' Strings are stored as-is, and the default is an empty string rather than Nothing.
        ''' </summary>
        Protected Overrides Function Parse(value As String) As String
            Return value
        End Function

        Protected Overrides Function Serialize(value As String) As String
            Return value
        End Function

        Protected Overrides Function CreateDefaultValue() As String
            Return String.Empty
        End Function
    End Class

    Public Class ProfileSectionSystemTypeProperty
        Inherits TypedProfileSectionProperty(Of Type)

        Friend Sub New(parent As ProfileSection, element As XElement, propertyInfo As PropertyInfo, isNullable As Boolean)
            MyBase.New(parent, element, propertyInfo, isNullable)
        End Sub

        ''' <summary>
        ''' Assembly names equal to this class's assembly resolve to the loaded assembly; others go
        ''' through Assembly.Load. Empty text gives Nothing.
        ''' </summary>
        Protected Overrides Function Parse(value As String) As Type
            If String.IsNullOrEmpty(value) Then Return Nothing
            Dim defaultAssembly = Me.GetType.Assembly.GetName
            Return Type.GetType(value, Function(assemblyName)
                                           If assemblyName.Name = defaultAssembly.Name Then
                                               Return Me.GetType.Assembly
                                           End If
                                           Return System.Reflection.Assembly.Load(assemblyName.ToString)
                                       End Function,
                                Function(typeAssembly, typeName, caseInsensitive)
                                    If typeAssembly Is Nothing Then
                                        ' A type name without an assembly part resolves through
                                        ' Type.GetType, which searches the calling assembly and
                                        ' the core library.
                                        Return Type.GetType(typeName)
                                    End If
                                    Return typeAssembly.GetType(typeName)
                                End Function)
        End Function
        Protected Overrides Function Serialize(value As Type) As String
            If value Is Nothing Then Return String.Empty
            ' Types from this assembly are stored by FullName and others by assembly-qualified
            ' name. Parse accepts both forms, so a stored value reads back as the same type.
            If value.Assembly Is Me.GetType.Assembly Then
                Return value.FullName
            End If
            Return value.AssemblyQualifiedName
        End Function

        Protected Overrides Function CreateDefaultValue() As Type
            Return GetType(String)
        End Function
    End Class

    Public Class ProfileSectionFileInfoProperty
        Inherits TypedProfileSectionProperty(Of System.IO.FileInfo)

        Friend Sub New(parent As ProfileSection, element As XElement, propertyInfo As PropertyInfo, isNullable As Boolean)
            MyBase.New(parent, element, propertyInfo, isNullable)
        End Sub

        ''' <summary>
        ''' Returns Nothing when there is no root section, rooted paths included. Relative text is
        ''' appended directly to the profile's directory name, with no separator added.
        ''' </summary>
        Protected Overrides Function Parse(value As String) As System.IO.FileInfo
            If String.IsNullOrEmpty(value) Then Return Nothing

            If Me.Section.RootSection Is Nothing Then Return Nothing
            If System.IO.Path.IsPathRooted(value) Then Return New System.IO.FileInfo(value)

            Dim profileDir = Me.Section.RootSection.Profile.DirectoryName
            Return New System.IO.FileInfo($"{profileDir}{value}")

        End Function

        Protected Overrides Function Serialize(value As System.IO.FileInfo) As String
            If value Is Nothing Then Return String.Empty

            Dim profileDir = Me.Section.RootSection.Profile.DirectoryName
            ' Strips the profile directory prefix so stored paths stay relative. Parse
            ' concatenates the same prefix back, restoring FullName.
            If String.IsNullOrEmpty(profileDir) = False AndAlso value.FullName.StartsWith(profileDir) Then
                Return value.FullName.Substring(profileDir.Length)
            End If
            Return value.FullName
        End Function

        Protected Overrides Function CreateDefaultValue() As System.IO.FileInfo
            Return Nothing
        End Function
    End Class

    Public Class ProfileSectionDirectoryInfoProperty
        Inherits TypedProfileSectionProperty(Of System.IO.DirectoryInfo)

        Friend Sub New(parent As ProfileSection, element As XElement, propertyInfo As PropertyInfo, isNullable As Boolean)
            MyBase.New(parent, element, propertyInfo, isNullable)
        End Sub

        ''' <summary>
        ''' Rooted paths are accepted before the root section is checked, so they still parse
        ''' without a profile. Relative text is appended to the profile directory as in the file
        ''' variant.
        ''' </summary>
        Protected Overrides Function Parse(value As String) As System.IO.DirectoryInfo
            If String.IsNullOrEmpty(value) Then Return Nothing

            If System.IO.Path.IsPathRooted(value) Then Return New System.IO.DirectoryInfo(value)
            If Me.Section.RootSection Is Nothing Then Return Nothing

            Dim profileDir = Me.Section.RootSection.Profile.DirectoryName
            Return New System.IO.DirectoryInfo($"{profileDir}{value}")

        End Function

        Protected Overrides Function Serialize(value As System.IO.DirectoryInfo) As String
            If value Is Nothing Then Return String.Empty

            Dim profileDir = Me.Section.RootSection.Profile.DirectoryName
            ' Same prefix stripping as the file variant, reversed by plain concatenation in Parse.
            If String.IsNullOrEmpty(profileDir) = False AndAlso value.FullName.StartsWith(profileDir) Then
                Return value.FullName.Substring(profileDir.Length)
            End If
            Return value.FullName
        End Function

        Protected Overrides Function CreateDefaultValue() As System.IO.DirectoryInfo
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Exception type carrying a message and optionally the exception that caused it.
    ''' </summary>
    Public Class ValueParseException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerEx As Exception)
            MyBase.New(message, innerEx)
        End Sub
    End Class
End Namespace
