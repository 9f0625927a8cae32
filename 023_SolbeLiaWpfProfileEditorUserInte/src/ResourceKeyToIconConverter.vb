Imports System.Windows.Data
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports System.Windows.Markup
Imports SolbeLia.Wpf.ProfileEditor.Icons

<ValueConversion(GetType(String), GetType(System.Windows.UIElement))>
Friend Class ResourceKeyToIconConverter
    Implements IValueConverter

    ''' <summary>
    ''' The bound value must be a Type object, not an instance of it; IsAssignableFrom is True when
    ''' that type is the listed one or derives from or implements it.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' Stays Nothing when no case matches, so the target receives null and shows no icon.
        Dim result As Object = Nothing

        Dim name = TryCast(value, Type)
        ' Any value that is not a Type, including Nothing, leaves the target unchanged rather than
        ' clearing it.
        If name Is Nothing Then
            Return Binding.DoNothing
        End If


        ' Select Case True tests the cases top to bottom and stops at the first that is True, so a
        ' type assignable to several listed types gets the icon of the earliest one. For example,
        ' a type deriving from both FeatureSettingSectionBase and FeatureSection would get
        ' FeatureSettingIcon16x16, because that case comes first. A new type must therefore sit
        ' above any listed base type it derives from.
        Select Case True
            Case GetType(ImageVariableTypeSection).IsAssignableFrom(name)
                ' A new icon element is built on every call, so no UIElement instance is shared
                ' between two bound targets; a WPF element can have only one visual parent.
                result = New BitmapImageIcon16x16()
            Case GetType(LabelVariableTypeSection).IsAssignableFrom(name)
                result = New LabelIcon16x16()
            Case GetType(UserDefinedFeatureSection).IsAssignableFrom(name)
                result = New UserDefinedFeatureIcon16x16()
            Case GetType(FeatureSettingSectionBase).IsAssignableFrom(name)
                result = New FeatureSettingIcon16x16()
            Case GetType(BuiltinFeatureSection).IsAssignableFrom(name)
                result = New FeatureIcon16x16()
            Case GetType(FileBasedFeatureSection).IsAssignableFrom(name)
                result = New HardDiskIcon16x16()
            Case GetType(FeatureSection).IsAssignableFrom(name)
                result = New FeatureIcon16x16()
            Case GetType(FeaturesSection).IsAssignableFrom(name)
                result = New FeaturesIcon16x16()
            Case GetType(VariablesSection).IsAssignableFrom(name)
                result = New PropertiesIcon16x16()
            Case GetType(ActivitiesSection).IsAssignableFrom(name)
                result = New SynchronizeIcon16x16()
            Case GetType(VariableGroupSection).IsAssignableFrom(name)
                result = New FolderIcon16x16()
            Case GetType(VariableSection).IsAssignableFrom(name)
                result = New PropertiesIcon16x16()
            Case GetType(NumberGeneratorsSection).IsAssignableFrom(name)
                result = New NumberGeneratorIcon16x16()
            Case GetType(NumberGeneratorSectionBase).IsAssignableFrom(name)
                result = New NumberGeneratorIcon16x16()
            Case GetType(EpdmNumberGeneratorSection).IsAssignableFrom(name)
                result = New EpdmNumberGeneratorIcon16x16()
            Case GetType(FileNamesSection).IsAssignableFrom(name)
                result = New FileNameDefinitionIcon16x16()
            Case GetType(FileNameDefinitionSection).IsAssignableFrom(name)
                result = New FileNameDefinitionIcon16x16()
            Case GetType(DirectoryNamesSection).IsAssignableFrom(name)
                result = New FileNameDefinitionIcon16x16()
            Case GetType(DirectoryNameDefinitionSection).IsAssignableFrom(name)
                result = New DirectoryNameDefinitionIcon16x16()
            Case GetType(GlobalClassificationsSection).IsAssignableFrom(name)
                result = New FixedClassificationIcon16x16()
            Case GetType(FixedClassificationSection).IsAssignableFrom(name)
                result = New FixedClassificationIcon16x16()
            Case GetType(MaterialDatabaseSection).IsAssignableFrom(name)
                result = New DatabaseIcon16x16()
            Case GetType(ClassificationsSection).IsAssignableFrom(name)
                result = New FixedClassificationIcon16x16()
            Case GetType(ClassificationVariableSection).IsAssignableFrom(name)
                result = New PropertiesIcon16x16()
            Case GetType(ClassificationVariableGroupSection).IsAssignableFrom(name)
                result = New FolderIcon16x16()
            Case GetType(ClassificationSectionBase).IsAssignableFrom(name)
                result = New ClassificationIcon16x16()
            Case GetType(ClassificationRuleSection).IsAssignableFrom(name)
                result = New ClassificationIcon16x16()
            Case GetType(VariableRuleSection).IsAssignableFrom(name)
                result = New VariableRuleIcon16x16()
            Case GetType(DirectoryRuleSection).IsAssignableFrom(name)
                result = New DirectoryRuleIcon16x16()
            Case GetType(UserInterfacesSection).IsAssignableFrom(name)
                result = New UserInterfaceIcon16x16()
            Case GetType(UserInterfaceSection).IsAssignableFrom(name)
                result = New UserInterfaceIcon16x16()
            Case GetType(TabsSection).IsAssignableFrom(name)
                result = New TabGroupIcon16x16()
            Case GetType(TabSection).IsAssignableFrom(name)
                result = New TabGroupIcon16x16()
            Case GetType(GroupBoxSection).IsAssignableFrom(name)
                result = New GroupBoxIcon16x16()
            Case GetType(ItemTableSection).IsAssignableFrom(name)
                result = New DataTableIcon16x16()
            Case GetType(TableViewsSection).IsAssignableFrom(name)
                result = New DataTableIcon16x16()
            Case GetType(CommandSection).IsAssignableFrom(name)
                result = New CopyIcon16x16()
            Case GetType(TextVariableTypeSection).IsAssignableFrom(name)
                result = New TextInputIcon16x16()
            Case GetType(TextVariableTypeSection).IsAssignableFrom(name)
                result = New TextInputIcon16x16()
            Case GetType(ListVariableTypeSection).IsAssignableFrom(name)
                result = New ListIcon16x16()
            Case GetType(NumberSequenceVariableTypeSection).IsAssignableFrom(name)
                result = New NumberSequenceIcon16x16()
            Case GetType(DimensionLinkVariableTypeSection).IsAssignableFrom(name)
                result = New DimensionLinkIcon16x16()
            Case GetType(ColorVariableTypeSection).IsAssignableFrom(name)
                result = New ColorSelectorIcon16x16()
            Case GetType(ToggleVariableTypeSection).IsAssignableFrom(name)
                result = New ToggleIcon16x16()
            Case GetType(DateVariableTypeSection).IsAssignableFrom(name)
                result = New DateIcon16x16()
            Case GetType(UserVariableTypeSection).IsAssignableFrom(name)
                result = New UserIcon16x16()
            Case GetType(CommandVariableTypeSection).IsAssignableFrom(name)
                result = New TextInputIcon16x16()
            Case GetType(VariableTypeSection).IsAssignableFrom(name)
                result = New TextInputIcon16x16()
            Case GetType(ListsSection).IsAssignableFrom(name)
                result = New ListsIcon16x16()
            Case GetType(ListSection).IsAssignableFrom(name)
                result = New ListsIcon16x16()
            Case GetType(DatabaseListsSection).IsAssignableFrom(name)
                result = New DataSourcesIcon16x16()
            Case GetType(DataFolderSection).IsAssignableFrom(name)
                result = New HardDiskIcon16x16()
            Case GetType(DatabaseConnectionSection).IsAssignableFrom(name)
                result = New DatabaseIcon16x16()
            Case GetType(FileListsSection).IsAssignableFrom(name)
                result = New HardDiskIcon16x16()
            Case GetType(RegularListsSection).IsAssignableFrom(name)
                result = New ListsIcon16x16()
            Case GetType(DataColumnSection).IsAssignableFrom(name)
                result = New DataTableIcon16x16()
            Case GetType(ListSection).IsAssignableFrom(name)
                result = New ListsIcon16x16()
            Case GetType(TextFileSection).IsAssignableFrom(name)
                result = New TextFileIcon16x16()
            Case GetType(XmlFileSection).IsAssignableFrom(name)
                result = New XmlFileIcon16x16()
            Case GetType(QueryListSection).IsAssignableFrom(name)
                result = New SqlQueryIcon16x16()
            Case GetType(MaterialListsSection).IsAssignableFrom(name)
                result = New MaterialListsIcon16x16()
            Case GetType(MaterialListSection).IsAssignableFrom(name)
                result = New MaterialListsIcon16x16()
            Case GetType(ActivitiesSection).IsAssignableFrom(name)
                result = New CopyIcon16x16()
            Case GetType(ActivityTypeSection).IsAssignableFrom(name)
                result = New CopyIcon16x16()
            Case GetType(ActivitySection).IsAssignableFrom(name)
                result = New CopyIcon16x16()
            Case GetType(ActivitySection).IsAssignableFrom(name)
                result = New CopyIcon16x16()
            Case GetType(ConnectionsSection).IsAssignableFrom(name)
                result = New ConnectionsIcon16x16()
            Case GetType(EpdmVaultSection).IsAssignableFrom(name)
                result = New EpdmVaultIcon16x16()
            Case GetType(VariableValidationSection).IsAssignableFrom(name)
                result = New ValidationIcon16x16()
            Case GetType(ClassificationVariableValidationSection).IsAssignableFrom(name)
                result = New ValidationIcon16x16()
            Case GetType(ClassificationVariableValidationsSection).IsAssignableFrom(name)
                result = New ValidationIcon16x16()
            Case GetType(ClassificationDefaultValueSection).IsAssignableFrom(name)
                result = New DefaultValueIcon16x16()
            Case GetType(ClassificationDefaultValuesSection).IsAssignableFrom(name)
                result = New DefaultValueIcon16x16()
            Case GetType(ClassificationVariablesSection).IsAssignableFrom(name)
                result = New PropertiesIcon16x16()
            Case GetType(VariableDefaultValueSection).IsAssignableFrom(name)
                result = New DefaultValueIcon16x16()
            Case GetType(ClassificationRulesSection).IsAssignableFrom(name)
                result = New VariableRuleIcon16x16()
            Case GetType(CopyModeSection).IsAssignableFrom(name)
                result = New CopyModeIcon16x16()
            Case GetType(PrintModeSection).IsAssignableFrom(name)
                result = New PrintModeIcon16x16()
            Case GetType(MacroModeSection).IsAssignableFrom(name)
                result = New MacroModeIcon16x16()
            Case GetType(SaveAsModeSection).IsAssignableFrom(name)
                result = New SaveAsModeIcon16x16()
            Case GetType(ModeSection).IsAssignableFrom(name)
                result = New PropertiesIcon16x16()
            Case GetType(ModesSection).IsAssignableFrom(name)
                result = New GearIcon16x16()
            Case GetType(ProfileSection).IsAssignableFrom(name)
                result = New PropertiesIcon16x16()

                ' COMMANDS
            Case GetType(ShowHelpMenuItem).IsAssignableFrom(name)
                ' From here the cases match command and menu-item types rather than section types,
                ' under the same first-match rule.
                result = New HelpIcon16x16()

            Case GetType(DeleteSectionContextMenuItem).IsAssignableFrom(name)
                result = New DeleteIcon16x16()

            Case GetType(SuppressFeatureMenuItem).IsAssignableFrom(name)
                result = New SuppressIcon16x16()

            Case GetType(UnSuppressFeatureMenuItem).IsAssignableFrom(name)
                result = New UnsuppressIcon16x16()

            Case GetType(GotoFeatureMenuItem).IsAssignableFrom(name)
                result = New NextIcon16x16()

            Case GetType(GotoSectionMenuItem).IsAssignableFrom(name)
                result = New PreviousIcon16x16()


            Case GetType(ExpandChildrenMenuItem).IsAssignableFrom(name)
                result = New ExpandIcon16x16()

            Case GetType(CollapseChildrenMenuItem).IsAssignableFrom(name)
                result = New CollapseIcon16x16()

            Case GetType(ConvertToRegularListMenuItem).IsAssignableFrom(name)
                result = New ListIcon16x16()

            Case GetType(ConvertToTextFileListMenuItem).IsAssignableFrom(name)
                result = New ListIcon16x16()

                ' SORTING
            Case GetType(SortChildSectionsAscendingContextMenuItem).IsAssignableFrom(name)
                ' The two sort commands differ only in their icon and must both sit in this list
                ' to get one.
                result = New SortAscendingIcon16x16()

            Case GetType(SortChildSectionsDescendingContextMenuItem).IsAssignableFrom(name)
                result = New SortDescendingIcon16x16()

        End Select

        Return result

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' The icon is display-only; returning DoNothing keeps anything on the target from being
        ' written back to the source.
        Return Binding.DoNothing
    End Function

End Class

''' <summary>
''' Lets XAML create the icon converter inline instead of declaring it as a resource; each use gets
''' its own instance from ProvideValue.
''' </summary>
Public Class ResourceKeyToIconConverterExtension
    Inherits MarkupExtension

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return New ResourceKeyToIconConverter()
    End Function
End Class


''' <summary>
''' Serves a set of options bound to one ListEditMode value, where each option names its own mode as
''' a member-name string in ConverterParameter.
''' </summary>
Public Class ListModeToBooleanConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type,
        ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object _
        Implements IValueConverter.Convert

        ' The bound value must convert to Integer, so the mode is compared by its underlying
        ' number, not by name.
        Dim result As Integer = CInt(value)
        Dim parentName As ObveVik.ListEditMode

        ' If the parameter is missing or names no ListEditMode member, TryParse returns False,
        ' which is ignored, and parentName keeps the enum's zero value for the comparison.
        [Enum].TryParse(CStr(parameter), parentName)

        ' Example: if the bound mode has underlying value 1 and the parameter names the member
        ' whose value is 1, the result is True; for any other parameter it is False.
        Return result = parentName

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type,
        ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object _
        Implements IValueConverter.ConvertBack

        ' Only an option switched on writes back, and it sends the mode named in its own
        ' parameter.
        If CBool(value) Then
            Dim parentName As ObveVik.ListEditMode
            [Enum].TryParse(CStr(parameter), parentName)
            Return parentName
        End If

        ' An option switched off returns DoNothing, so it never overwrites the mode that another
        ' option has set.
        Return System.Windows.Data.Binding.DoNothing

    End Function

End Class


''' <summary>
''' XAML markup-extension form of the list-mode converter, returning a new instance for each use.
''' </summary>
Public Class ListModeToBooleanConverterExtension
    Inherits MarkupExtension

    Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) _
        As Object

        Return New ListModeToBooleanConverter()

    End Function
End Class

''' <summary>
''' Single-value binding between expression text in the source and a parsed Expression in the
''' target.
''' </summary>
Public Class StringToValuePartCollectionConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        ' The starting value doubles as the fallback: it is returned for non-string input and kept
        ' when Parse throws, so such input yields a new default Expression rather than a binding
        ' error.
        Dim result As New Global.SolbeLia.Library.Expression
        Dim parseTextResult As String = TryCast(value, String)

        If parseTextResult Is Nothing Then
            Return result
        End If

        Try
            result = Global.SolbeLia.Library.Expression.Parse(parseTextResult)
        Catch ex As Exception
            ' Parse failures are swallowed after writing a fixed trace line; the caller still
            ' receives the default Expression.
            Trace.WriteLine("Failed to parse value part collection")
        End Try

        Return result

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack

        Dim result As Object
        ' Anything other than an Expression, including Nothing, is written back to the source as
        ' an empty string.
        Dim valuePartCollection = TryCast(value, Global.SolbeLia.Library.Expression)

        If valuePartCollection Is Nothing Then
            result = String.Empty
        Else
            ' GetExpression turns the parsed parts back into text, so Convert followed by
            ' ConvertBack round-trips through text.
            result = valuePartCollection.GetExpression
        End If

        Return result

    End Function
End Class

''' <summary>
''' Multi-binding form of the converter above. Only the first bound value is parsed, and any further
''' values do not affect the result.
''' </summary>
Public Class StringToValuePartCollectionConverter2
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert

        Dim result As New Global.SolbeLia.Library.Expression

        ' A null or empty values array gets the same new default Expression as a non-string first
        ' value.
        If (values Is Nothing) Then
            Return result
        End If

        If (values.Count = 0) Then
            Return result
        End If

        Dim parseTextResult As Object = values(0)
        Dim valueString As String = TryCast(parseTextResult, String)

        If valueString Is Nothing Then
            Return result
        End If

        Try
            ' Parse errors are handled as in the single-value converter: a trace line is written
            ' and the default Expression is kept.
            result = Global.SolbeLia.Library.Expression.Parse(valueString)
        Catch ex As Exception
            Trace.WriteLine("Failed to parse value part collection")
        End Try

        Return result

    End Function

    ''' <summary>
    ''' The returned array holds a single element, matching the single value that Convert reads from
    ''' values(0).
    ''' </summary>
    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack

        Dim valuePartCollection As Global.SolbeLia.Library.Expression = TryCast(value, Global.SolbeLia.Library.Expression)

        If (valuePartCollection Is Nothing) Then
            Return New Object() {String.Empty}
        End If

        Dim expressionString = valuePartCollection.GetExpression()
        Return New Object() {expressionString}

    End Function

End Class
