Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class DocumentManagerMode

#Region "File and directory names"

        ''' <summary>
        ''' Builds a new file name for the selection from the profile's file name definition: the
        ''' first override whose classification applies, else the given definition, else the most
        ''' specific classification of the mode that applies and names one. Separators are held
        ''' back until a non-empty value follows, so ["A", "-", empty variable] gives "A". With
        ''' appendExtension the extension of the selection's document is added; with
        ''' useOriginalNameWhenEmpty an empty result falls back to the document's own file name.
        ''' The page values fill PageName and PageNumber elements. DirectoryName holds the
        ''' generated directory name.
        ''' </summary>
        Public Function GenerateFileName(selection As VariableSource,
                                         appendExtension As Boolean,
                                         useOriginalNameWhenEmpty As Boolean,
                                         fileNameDefinition As FileNameDefinitionSection,
                                         pageName As String,
                                         pageNumber As Integer?,
                                         pageCount As Integer?,
                                         [overrides] As IEnumerable(Of OverrideFileNameSection)) As FileNameResult
            Dim originalPath = If(selection?.ReferencedConfiguration?.FullPath, String.Empty)
            Dim result As New FileNameResult(String.Empty, IO.Path.GetFileName(originalPath))

            Dim override = FindOverride(selection, [overrides], Function(o) o.FileNameDefinition IsNot Nothing)
            Dim definition As FileNameDefinitionSection = If(override?.FileNameDefinition, fileNameDefinition)
            If definition Is Nothing AndAlso selection IsNot Nothing Then
                Dim classifications As ProfileSection = If(DirectCast(ModeSection?.GetClassifications(), ProfileSection), Profile?.Root?.Classifications)
                definition = classifications?.FindChildren(Of ClassificationSectionBase)().
                    LastOrDefault(Function(c) c.FileNameDefinition IsNot Nothing AndAlso Applies(c, selection))?.FileNameDefinition
            End If

            Dim name = If(definition Is Nothing, String.Empty, ComposeName(definition, selection, pageName, pageNumber, pageCount, result.VariableValues))
            If String.IsNullOrEmpty(name) AndAlso useOriginalNameWhenEmpty Then name = IO.Path.GetFileNameWithoutExtension(originalPath)
            Dim extension = IO.Path.GetExtension(originalPath)
            If appendExtension AndAlso Not String.IsNullOrEmpty(name) AndAlso Not name.EndsWith(extension, StringComparison.OrdinalIgnoreCase) Then name &= extension

            result.FileName = name
            result.DirectoryName = GenerateDirectoryName(selection, Nothing, [overrides])
            Return result
        End Function

        ''' <summary>
        ''' Builds the directory name of the selection from the directory name definition of the
        ''' first override whose classification applies, else from the given definition. Without
        ''' either the result is empty, and callers keep the folder they have.
        ''' </summary>
        Public Function GenerateDirectoryName(selection As VariableSource,
                                              directoryNameDefinition As DirectoryNameDefinitionSection,
                                              [overrides] As IEnumerable(Of OverrideFileNameSection)) As String
            Dim override = FindOverride(selection, [overrides], Function(o) o.DirectoryNameDefinition IsNot Nothing)
            Dim definition As DirectoryNameDefinitionSection = If(override?.DirectoryNameDefinition, directoryNameDefinition)
            If definition Is Nothing Then Return String.Empty
            Return ComposeName(definition, selection, Nothing, Nothing, Nothing, New Dictionary(Of String, Object))
        End Function

        Private Shared Function FindOverride(selection As VariableSource, [overrides] As IEnumerable(Of OverrideFileNameSection), hasDefinition As Func(Of OverrideFileNameSection, Boolean)) As OverrideFileNameSection
            If [overrides] Is Nothing Then Return Nothing
            Return [overrides].FirstOrDefault(Function(o) hasDefinition(o) AndAlso (o.Classification Is Nothing OrElse (selection IsNot Nothing AndAlso Applies(o.Classification, selection))))
        End Function

        ''' <summary>
        ''' A selection that is a CAD selection is evaluated by the classification's rules; any
        ''' other by its document classification bitmask.
        ''' </summary>
        Private Shared Function Applies(classification As ClassificationSectionBase, selection As VariableSource) As Boolean
            Dim cadSelection = TryCast(selection, Interfaces.Cad.ISelection)
            If cadSelection IsNot Nothing Then Return classification.AppliesTo(cadSelection, ClassificationSectionBase.DummyLogger.Instance)
            Dim bitmask = classification.ClassificationBitmask
            Return bitmask <> ClassificationBitmask.Undefined AndAlso (selection.ClassificationBitmask And bitmask) = bitmask
        End Function

        ''' <summary>
        ''' Joins the values of the definition's elements in order. Separators and directory
        ''' separators wait for the next non-empty value: those before the first value or after the
        ''' last are dropped. Values other than the vault root pass through the definition's
        ''' character replacements. The values read from variables are stored in variableValues by
        ''' variable id.
        ''' </summary>
        Private Function ComposeName(definition As FileNameDefinitionSectionBase, selection As VariableSource, pageName As String, pageNumber As Integer?, pageCount As Integer?, variableValues As IDictionary(Of String, Object)) As String
            Dim builder As New Text.StringBuilder
            Dim separators As New Queue(Of String)

            For Each element In definition.Elements
                Select Case True
                    Case TypeOf element Is SeparatorSection
                        If builder.Length > 0 Then separators.Enqueue(DirectCast(element, SeparatorSection).Value)
                    Case TypeOf element Is DirectorySeparatorSection
                        If builder.Length > 0 Then separators.Enqueue(IO.Path.DirectorySeparatorChar)
                    Case Else
                        Dim value = GetValueOf(element, definition, selection, pageName, pageNumber, pageCount, variableValues)
                        If Not String.IsNullOrEmpty(value) AndAlso Not TypeOf element Is VaultRootSection Then value = definition.ReplaceCharactersIn(value)
                        If String.IsNullOrEmpty(value) Then Continue For
                        While separators.Count > 0
                            builder.Append(separators.Dequeue())
                        End While
                        builder.Append(value)
                End Select
            Next

            Return builder.ToString()
        End Function

        Private Function GetValueOf(element As FilenameDefinitionElementSection, definition As FileNameDefinitionSectionBase, selection As VariableSource, pageName As String, pageNumber As Integer?, pageCount As Integer?, variableValues As IDictionary(Of String, Object)) As String
            Dim onlyOnePage = pageCount.HasValue AndAlso pageCount.Value = 1
            Select Case True
                Case TypeOf element Is StringLiteralSection
                    Return DirectCast(element, StringLiteralSection).Value
                Case TypeOf element Is OriginalValueSection
                    Return IO.Path.GetFileNameWithoutExtension(If(selection?.ReferencedConfiguration?.FullPath, String.Empty))
                Case TypeOf element Is ParentValueSection
                    ' The parent is named by the same definition.
                    Dim parent = ParentOf(selection)
                    If parent Is Nothing Then Return String.Empty
                    Return ComposeName(definition, parent, pageName, pageNumber, pageCount, New Dictionary(Of String, Object))
                Case TypeOf element Is VariableValueSection
                    Dim section = DirectCast(element, VariableValueSection)
                    If section.Parameter Is Nothing Then Return String.Empty
                    Dim value = VariableValueOf(selection, section.Parameter.Id)
                    Dim ancestor = ParentOf(selection)
                    While String.IsNullOrEmpty(value) AndAlso section.UseParentValueWhenEmpty AndAlso ancestor IsNot Nothing
                        value = VariableValueOf(ancestor, section.Parameter.Id)
                        ancestor = ParentOf(ancestor)
                    End While
                    variableValues(section.Parameter.Id) = value
                    Return value
                Case TypeOf element Is PageNameSection
                    If onlyOnePage AndAlso DirectCast(element, PageNameSection).ExcludeIfOnlyOnePage Then Return String.Empty
                    Return pageName
                Case TypeOf element Is PageNumberSection
                    If Not pageNumber.HasValue OrElse (onlyOnePage AndAlso DirectCast(element, PageNumberSection).ExcludeIfOnlyOnePage) Then Return String.Empty
                    Return pageNumber.Value.ToString(Globalization.CultureInfo.InvariantCulture)
                Case TypeOf element Is GuidSection
                    Dim format = DirectCast(element, GuidSection).Format
                    Return Guid.NewGuid().ToString(If(String.IsNullOrEmpty(format), "D", format))
                Case TypeOf element Is TimestampSection
                    Dim section = DirectCast(element, TimestampSection)
                    Dim now = If(section.UseUtc, DateTime.UtcNow, DateTime.Now)
                    If section.UseTicks Then Return now.Ticks.ToString(Globalization.CultureInfo.InvariantCulture)
                    Return now.ToString(section.Format, Globalization.CultureInfo.InvariantCulture)
                Case TypeOf element Is VaultRootSection
                    Dim vault = DirectCast(element, VaultRootSection).Vault
                    Dim service = Application.GetService(Of IVaultService)()
                    If vault Is Nothing OrElse service Is Nothing OrElse Not service.IsAvailable Then Return String.Empty
                    Return service.GetView(vault.VaultName)?.VaultPath
            End Select
            Return String.Empty
        End Function

        Private Shared Function VariableValueOf(selection As VariableSource, variableId As String) As String
            If selection Is Nothing OrElse Not selection.HasVariable(variableId) Then Return String.Empty
            Return selection.Variable(variableId)?.Value
        End Function

        Private Shared Function ParentOf(selection As VariableSource) As VariableSource
            If TypeOf selection Is Item Then Return DirectCast(selection, Item).Parent
            Return TryCast(selection, BomRow)?.Parent
        End Function

#End Region

    End Class

End Namespace
