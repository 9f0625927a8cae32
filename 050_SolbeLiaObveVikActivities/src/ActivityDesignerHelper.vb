' Builds the property editors that activity designers show for choosing profile sections, types,
' methods and enum values. Almost every section picker goes through
' ActivityDesignerSelectedSectionProperty(Of T).Create with three functions: one lists the
' candidate sections, an optional one creates a new section, and one wraps each section in a
' SelectedSection with its display text. The candidates come from the profile reached through the
' owning activity section's RootSection, or from the PropertiesModeSection the activity sits
' under. Most pickers return Nothing when that profile, or for item tables that mode, cannot be
' reached. Derived classes supply the subroutine argument delegates.
Imports SolbeLia.ObveVik.Activities.Internal
Imports SolbeLia.ObveVik.Profile
Imports System.Activities
Imports System.Activities.Presentation
Imports System.Activities.Presentation.Model

Public MustInherit Class ActivityDesignerHelper

	''' <summary>
	''' Service container handed to every Create call and to each SelectedSection wrapper built
	''' below.
	''' </summary>
	Private ReadOnly _serviceContainer As Interfaces.Application.IServiceContainer

	''' <summary>
	''' Activity section this helper serves; its RootSection.Profile and its enclosing mode decide
	''' which sections the pickers offer.
	''' </summary>
	Public ReadOnly Property ActivitySection As ActivitySection
		Get
			Return _activitySection
		End Get
	End Property

       Private ReadOnly _activitySection As ActivitySection

       ''' <summary>
       ''' Both arguments are stored as given; no picker works without an activity section, since
       ''' each one reads its RootSection or its parents.
       ''' </summary>
       Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, activitySection As ActivitySection)
           _activitySection = activitySection
           _serviceContainer = serviceContainer
       End Sub

	''' <summary>
	''' Looked up again through FindParent on every read rather than cached, so the methods below
	''' can test it when a picker is built and read it again inside their candidate lambdas. It is
	''' Nothing when the activity is not under a PropertiesModeSection.
	''' </summary>
	Public ReadOnly Property ModeSection As PropertiesModeSection
		Get
			Return _activitySection.FindParent(Of PropertiesModeSection)()
		End Get
	End Property

	''' <summary>
	''' The fixed sequence is wrapped in a lambda so it fits the same function-based helper
	''' signature as CreateMethodProperty; each call of that lambda returns the same sequence
	''' object.
	''' </summary>
	Public Function CreateTypeProperty(activityDesigner As ActivityDesigner, propertyName As String, values As IEnumerable(Of Type), Optional selectionChanged As Action = Nothing) As SelectedTypeProperty
		Return SelectedTypePropertyHelper.Create(activityDesigner, Function() values, selectionChanged, propertyName)
	End Function

	''' <summary>
	''' The method list is passed as a function, so the candidates are produced each time the helper
	''' invokes it rather than being captured once here.
	''' </summary>
	Public Function CreateMethodProperty(activityDesigner As ActivityDesigner, propertyName As String, values As Func(Of IEnumerable(Of Reflection.MethodInfo)), Optional selectionChanged As Action = Nothing) As SelectedMethodProperty
		Return SelectedMethodPropertyHelper.Create(activityDesigner, values, selectionChanged, propertyName)
	End Function

	''' <summary>
	''' Enum pickers pass Nothing as the selection-changed callback, so no caller action runs when
	''' the choice changes.
	''' </summary>
	Public Function CreateEnumProperty(activityDesigner As ActivityDesigner, propertyName As String, values As Func(Of IEnumerable(Of Interfaces.Application.EnumValue))) As SelectedEnumProperty
		Return SelectedEnumPropertyHelper.Create(activityDesigner, values, Nothing, propertyName)
	End Function

	''' <summary>
	''' Same as the function overload, except that the fixed sequence is wrapped in a lambda that
	''' returns it unchanged.
	''' </summary>
	Public Function CreateEnumProperty(activityDesigner As ActivityDesigner, propertyName As String, values As IEnumerable(Of Interfaces.Application.EnumValue)) As SelectedEnumProperty
		Return SelectedEnumPropertyHelper.Create(activityDesigner, Function() values, Nothing, propertyName)
	End Function

       ''' <summary>
       ''' Offers the columns of the list named by another property of the same model item, given by
       ''' listRefPropertyName. No creator is passed, so columns can only be picked, not added,
       ''' here.
       ''' </summary>
       Public Function CreateDataColumnProperty(activityDesigner As ActivityDesigner, listRefPropertyName As String, propertyName As String) As SelectedSectionProperty(Of DataColumnSectionBase)
           Dim profile = _activitySection.RootSection.Profile
           If profile Is Nothing Then Return Nothing

           Return ActivityDesignerSelectedSectionProperty(Of DataColumnSectionBase).Create(
               _serviceContainer, activityDesigner,
               Function()
                   ' The list name is read only when the sibling property is set and holds an
                   ' InArgument(Of String) whose expression is a Literal(Of String). Any other
                   ' expression, such as a variable reference, leaves the name empty and yields no
                   ' columns.
                   Dim l = String.Empty
                   Dim lp = activityDesigner.ModelItem.Properties(listRefPropertyName)
                   If lp.IsSet Then
                       Dim ia = TryCast(lp.Value.GetCurrentValue(), InArgument(Of String))
                       If ia IsNot Nothing Then
                           Dim la = TryCast(ia.Expression, System.Activities.Expressions.Literal(Of String))
                           If la IsNot Nothing Then
                               l = la.Value
                           End If
                       End If
                   End If

                   ' For example, a literal value "Orders" is looked up below as a direct child of
                   ' the profile root, and that list's Columns become the choices. An empty or
                   ' unset name gives an empty array instead.
                   If String.IsNullOrEmpty(l) Then
                       Return Array.Empty(Of DataColumnSectionBase)()
                   End If

                   ' A missing child gives an empty array, but a child found under that name must
                   ' be a ListSection, because CType throws for any other type.
                   Dim list = CType(profile.Root.FindChild(l, False), ListSection)
                   If list Is Nothing Then
                       Return Array.Empty(Of DataColumnSectionBase)()
                   End If

                   Return list.Columns
               End Function,
               Nothing,
               Function(section) New Internal.SelectedSection(Of DataColumnSectionBase)(_serviceContainer, section, Function() section.Name),
               propertyName, Nothing)
       End Function

       ''' <summary>
       ''' Every list in AllLists is offered, but a newly created list is always a
       ''' RegularListSection added under RegularLists. The identity Select only exposes the lists
       ''' as a plain enumerable.
       ''' </summary>
       Public Function CreateListsProperty(activityDesigner As ActivityDesigner, propertyName As String, onSelectionChanged As Action) As SelectedSectionProperty(Of ListSection)
		Dim profile = _activitySection.RootSection.Profile
		If profile Is Nothing Then Return Nothing
		Return ActivityDesignerSelectedSectionProperty(Of ListSection).Create(_serviceContainer, activityDesigner,
						Function() profile.Root.Lists.AllLists.Select(Function(s) s),
						Function(what) profile.Root.Lists.RegularLists.AddChild(Of RegularListSection)(Nothing, Nothing, Nothing),
						Function(section) New Internal.SelectedSection(Of ListSection)(_serviceContainer, section, Function() section.Name),
						propertyName, onSelectionChanged)
	End Function

       ''' <summary>
       ''' Item tables come from the enclosing PropertiesModeSection rather than from the profile
       ''' root, so this picker is Nothing for an activity outside a mode. Each TableViews child is
       ''' DirectCast to ItemTableSection, so every child there must be one.
       ''' </summary>
       Public Function CreateItemTablesProperty(activityDesigner As ActivityDesigner, propertyName As String, onSelectionChanged As Action) As SelectedSectionProperty(Of ItemTableSection)
           Dim propertiesMode = _activitySection.FindParent(Of PropertiesModeSection)()
           If propertiesMode Is Nothing Then Return Nothing

           Return ActivityDesignerSelectedSectionProperty(Of ItemTableSection).Create(_serviceContainer, activityDesigner,
                   Function() propertiesMode.TableViews.Children.Select(Function(s) DirectCast(s, ItemTableSection)),
                   Function(what) propertiesMode.TableViews.AddChild(Of ItemTableSection)(Nothing, Nothing, Nothing),
                   Function(section) New Internal.SelectedSection(Of ItemTableSection)(_serviceContainer, section, Function() section.Name),
                   propertyName, onSelectionChanged)
       End Function

	''' <summary>
	''' Groups are shown by DisplayName, not Name, and a new group is created as a
	''' UserVariableGroupSection under Variables.
	''' </summary>
	Public Function CreateVariableGroupProperty(activityDesigner As ActivityDesigner, propertyName As String) As SelectedSectionProperty(Of VariableGroupSection)
		Dim profile = _activitySection.RootSection.Profile
		If profile Is Nothing Then Return Nothing

		Return ActivityDesignerSelectedSectionProperty(Of VariableGroupSection).Create(_serviceContainer, activityDesigner,
						Function() profile.Root.Variables.Children.Select(Function(s) DirectCast(s, VariableGroupSection)),
						Function(what) profile.Root.Variables.AddChild(Of UserVariableGroupSection)(Nothing, Nothing, Nothing),
						Function(section) New Internal.SelectedSection(Of VariableGroupSection)(_serviceContainer, section, Function() section.DisplayName),
						propertyName, Nothing)
	End Function

       ''' <summary>
       ''' FindChildren(Of ModeSection)(Nothing) collects the mode sections under Modes; a new mode
       ''' is created as a UserDefinedModeSection.
       ''' </summary>
       Public Function CreateModeProperty(activityDesigner As ActivityDesigner, propertyName As String) As SelectedSectionProperty(Of ModeSection)
           Dim profile = _activitySection.RootSection.Profile
           If profile Is Nothing Then Return Nothing

           Return ActivityDesignerSelectedSectionProperty(Of ModeSection).Create(_serviceContainer, activityDesigner,
                           Function() profile.Root.Modes.FindChildren(Of ModeSection)(Nothing),
                           Function(what) profile.Root.Modes.AddChild(Of UserDefinedModeSection)(Nothing, Nothing, Nothing),
                           Function(section) New Internal.SelectedSection(Of ModeSection)(_serviceContainer, section, Function() section.DisplayName),
                           propertyName, Nothing)
       End Function

       ''' <summary>
       ''' All variables across groups are offered, while new variables are always added to
       ''' DefaultGroup.
       ''' </summary>
       Public Function CreateVariableProperty(activityDesigner As ActivityDesigner, propertyName As String) As SelectedSectionProperty(Of VariableSection)
           Dim profile = _activitySection.RootSection.Profile
           If profile Is Nothing Then Return Nothing

           Return ActivityDesignerSelectedSectionProperty(Of VariableSection).Create(_serviceContainer, activityDesigner,
                           Function() profile.Root.Variables.AllVariables.Select(Function(s) s),
                           Function(what) profile.Root.Variables.DefaultGroup.AddChild(Of VariableSection)(Nothing, Nothing, Nothing),
                           Function(section) New Internal.SelectedSection(Of VariableSection)(_serviceContainer, section, Function()
                                                                                                                              ' The text is group display name, then a slash, then
                                                                                                                              ' variable name; a variable "Count" in a group shown
                                                                                                                              ' as "Inputs" reads "Inputs/Count". The cast
                                                                                                                              ' requires every variable's parent to be a
                                                                                                                              ' VariableGroupSection.
                                                                                                                              Dim theGroup = CType(section.Parent, VariableGroupSection)
                                                                                                                              Return $"{theGroup.DisplayName}/{section.Name}"
                                                                                                                          End Function),
                           propertyName, Nothing)
       End Function

       ''' <summary>
       ''' Implemented by derived classes to build the delegate for a subroutine's input arguments
       ''' in the given designer.
       ''' </summary>
       Public MustOverride Function CreateSubroutineInArguments(designer As ActivityDesigner) As ActivityDelegate

       ''' <summary>
       ''' Counterpart of CreateSubroutineInArguments for the subroutine's output arguments.
       ''' </summary>
       Public MustOverride Function CreateSubroutineOutArguments(designer As ActivityDesigner) As ActivityDelegate

       ''' <summary>
       ''' Gathers feature settings at any depth under Features and is keyed only by propertyName.
       ''' The settingTypeName argument is not read in this body. No creator is passed.
       ''' </summary>
       Public Function CreateFeatureSettingProperty(activityDesigner As ActivityDesigner, propertyName As String, settingTypeName As String) As SelectedSectionProperty(Of FeatureSettingSectionBase)
           Dim profile = _activitySection.RootSection.Profile
           If profile Is Nothing Then Return Nothing

           Return ActivityDesignerSelectedSectionProperty(Of FeatureSettingSectionBase).Create(_serviceContainer, activityDesigner,
                   Function()
                       Dim result = New List(Of FeatureSettingSectionBase)()
                       ' The delegate is declared before it is assigned so the lambda can call
                       ' itself. Each child's descendants are added before the child itself; for a
                       ' feature F holding settings S1 and S2, the result is S1 then S2, and F is
                       ' skipped unless it is itself a setting.
                       Dim traverse As Action(Of ProfileSection)
                       traverse = Sub(parentSection)
                                      For Each child In parentSection.Children
                                          traverse(child)
                                          Dim section = TryCast(child, FeatureSettingSectionBase)
                                          If section IsNot Nothing Then
                                              result.Add(section)
                                          End If
                                      Next
                                  End Sub
                       traverse(profile.Root.Features)

                       Return result
                   End Function,
                   Nothing,
                   Function(section) New Internal.SelectedSection(Of FeatureSettingSectionBase)(_serviceContainer, section, Function()
                                                                                                                                ' A setting whose parent is a
                                                                                                                                ' UserDefinedFeatureSection is shown as
                                                                                                                                ' "Parent/Setting", for example "F/S1". Any other
                                                                                                                                ' parent gives the bare setting name.
                                                                                                                                Dim parent = TryCast(section.Parent, UserDefinedFeatureSection)
                                                                                                                                If parent Is Nothing Then
                                                                                                                                    Return section.Name
                                                                                                                                End If

                                                                                                                                Return $"{parent.Name}/{section.Name}"
                                                                                                                            End Function),
                   propertyName, Nothing)
       End Function

       ''' <summary>
       ''' Offers every EPDM connection in Connections; a new vault section is added directly under
       ''' Connections.
       ''' </summary>
       Public Function CreateVaultProperty(activityDesigner As ActivityDesigner, propertyName As String) As SelectedSectionProperty(Of EpdmVaultSection)
           Dim profile = _activitySection.RootSection.Profile
           If profile Is Nothing Then Return Nothing

           Return ActivityDesignerSelectedSectionProperty(Of EpdmVaultSection).Create(_serviceContainer, activityDesigner,
                           Function() profile.Root.Connections.AllEpdmConnections.Select(Function(s) s),
                           Function(what) profile.Root.Connections.AddChild(Of EpdmVaultSection)(Nothing, Nothing, Nothing),
                           Function(section) New Internal.SelectedSection(Of EpdmVaultSection)(_serviceContainer, section, Function() section.Name),
                           propertyName, Nothing)
       End Function

	''' <summary>
	''' Lists subroutines from the current mode first and then the shared ones, and passes
	''' selectionChanged through so the caller can react to a new choice.
	''' </summary>
	Public Function CreateSubroutineProperty(activityDesigner As ActivityDesigner, propertyName As String, selectionChanged As Action) As SelectedSectionProperty(Of ActivitySection)
		Dim profile = _activitySection.RootSection.Profile
		If profile Is Nothing Then Return Nothing

           Return ActivityDesignerSelectedSectionProperty(Of ActivitySection).Create(_serviceContainer, activityDesigner,
                           Function()
                               Dim result = New List(Of ActivitySection)()
                               ' ModeSection is read again when the candidate lambda runs, so mode
                               ' subroutines are left out whenever the activity is not under a
                               ' mode at that moment.
                               If ModeSection IsNot Nothing Then result.AddRange(ModeSection.Activities.SubRoutine.Children.Select(Of ActivitySection)(Function(s) CType(s, ActivitySection)))
                               result.AddRange(profile.Root.SharedActivities.SubRoutine.Children.Select(Of ActivitySection)(Function(s) CType(s, ActivitySection)))
                               Return result
                           End Function,
                           If(ModeSection IsNot Nothing,
                               Function(what) ModeSection.Activities.SubRoutine.AddChild(Of ActivitySection)(Nothing, Nothing, Nothing),
                               CType(Nothing, Func(Of CreateNewSection, ActivitySection))),
                           Function(section) New Internal.SelectedSection(Of ActivitySection)(_serviceContainer, section, Function() section.Name),
                           propertyName, selectionChanged)
       End Function

       ''' <summary>
       ''' Offers the classification tree under each mode's Items node. Outside a mode, all modes
       ''' are searched and each name is prefixed with its mode.
       ''' </summary>
       Public Function CreateItemClassificationProperty(activityDesigner As ActivityDesigner, propertyName As String) As SelectedSectionProperty(Of ClassificationSectionBase)
           Dim profile = _activitySection.RootSection.Profile
           If profile Is Nothing Then Return Nothing

           ' The display function is chosen once, when the picker is built. Outside a mode a
           ' classification shown as "Bolts" in a mode shown as "Design" reads "Design.Bolts";
           ' inside a mode only "Bolts" is shown.
           Dim nameSelector As Func(Of ProfileSection, String)
           If ModeSection Is Nothing Then
               nameSelector = Function(section) section.FindParent(Of ModeSection)().DisplayName & "." & CType(section, ClassificationSectionBase).DisplayName
           Else
               nameSelector = Function(section) CType(section, ClassificationSectionBase).DisplayName
           End If

           Return ActivityDesignerSelectedSectionProperty(Of ClassificationSectionBase).Create(_serviceContainer, activityDesigner,
                           Function()
                               Dim result = New List(Of ClassificationSectionBase)()
                               ' Without a current mode, every child of Modes is cast to
                               ' PropertiesModeSection, so each one must be of that type;
                               ' otherwise only the current mode is searched.
                               Dim modes = New List(Of PropertiesModeSection)()
                               If ModeSection Is Nothing Then
                                   For Each child In profile.Root.Modes.Children
                                       modes.Add(CType(child, PropertiesModeSection))
                                   Next child
                               Else
                                   modes.Add(ModeSection)
                               End If

                               Dim traverse As Action(Of ProfileSection)
                               ' The traversal adds each child before its descendants, and every
                               ' child found must be a ClassificationSectionBase for the cast to
                               ' succeed.
                               traverse = Sub(parentSection)
                                              For Each child In parentSection.Children
                                                  Dim classifSection = CType(child, ClassificationSectionBase)
                                                  result.Add(classifSection)
                                                  traverse(classifSection)
                                              Next
                                          End Sub

                               For Each mode In modes
                                   ' The start node is named from the mode's Id; a mode with Id
                                   ' "M1" is searched under its child "M1.Items".
                                   Dim s = mode.Classifications.FindChild(mode.Id & ".Items", False)
                                   traverse(s)
                               Next mode

                               Return result
                           End Function,
                           If(ModeSection IsNot Nothing,
                               Function(what) ModeSection.Classifications.FindChild("Items", False).AddChild(Of ClassificationSection)(Nothing, Nothing, Nothing),
                               CType(Nothing, Func(Of CreateNewSection, ClassificationSectionBase))),
                           Function(section) New Internal.SelectedSection(Of ClassificationSectionBase)(_serviceContainer, section, nameSelector),
                           propertyName, Nothing)
       End Function

       ''' <summary>
       ''' Unlike CreateItemClassificationProperty, this takes every ClassificationSectionBase found
       ''' by FindChildren, not only the Items tree, and offers no creator. The name prefix follows
       ''' the same rule.
       ''' </summary>
       Public Function CreateAllClassificationsProperty(activityDesigner As ActivityDesigner, propertyName As String) As SelectedSectionProperty(Of ClassificationSectionBase)
           Dim profile = _activitySection.RootSection.Profile
           If profile Is Nothing Then Return Nothing

           Dim nameSelector As Func(Of ProfileSection, String)
           If ModeSection Is Nothing Then
               nameSelector = Function(section) section.FindParent(Of ModeSection)().DisplayName & "." & CType(section, ClassificationSectionBase).DisplayName
           Else
               nameSelector = Function(section) CType(section, ClassificationSectionBase).DisplayName
           End If

           Return ActivityDesignerSelectedSectionProperty(Of ClassificationSectionBase).Create(_serviceContainer, activityDesigner,
                           Function()
                               ' The scope is decided when the list is requested: the whole Modes
                               ' tree without a current mode, otherwise only the current mode's
                               ' Classifications.
                               If ModeSection Is Nothing Then
                                   Return profile.Root.Modes.FindChildren(Of ClassificationSectionBase)(Nothing)
                               Else
                                   Return ModeSection.Classifications.FindChildren(Of ClassificationSectionBase)(Nothing)
                               End If
                           End Function,
                           Nothing,
                           Function(section) New Internal.SelectedSection(Of ClassificationSectionBase)(_serviceContainer, section, nameSelector),
                           propertyName, Nothing)
       End Function

       ''' <summary>
       ''' Directory names are typed as FileNameDefinitionSectionBase, the same type the file-name
       ''' picker uses; new entries are DirectoryNameDefinitionSection objects under DirectoryNames.
       ''' </summary>
       Public Function CreateDirectoryNameDefinitionProperty(activityDesigner As ActivityDesigner, propertyName As String) As SelectedSectionProperty(Of FileNameDefinitionSectionBase)
           Dim profile = _activitySection.RootSection.Profile
           If profile Is Nothing Then Return Nothing

           Return ActivityDesignerSelectedSectionProperty(Of FileNameDefinitionSectionBase).Create(_serviceContainer, activityDesigner,
                           Function() profile.Root.DirectoryNames.Children.Select(Function(s) DirectCast(s, FileNameDefinitionSectionBase)),
                           Function(what) profile.Root.DirectoryNames.AddChild(Of DirectoryNameDefinitionSection)(Nothing, Nothing, Nothing),
                           Function(section) New Internal.SelectedSection(Of FileNameDefinitionSectionBase)(_serviceContainer, section, Function() section.Name),
                           propertyName, Nothing)
       End Function

       ''' <summary>
       ''' Each FileNames child is DirectCast to the base type, so all children there must derive
       ''' from it; new entries are FileNameDefinitionSection objects.
       ''' </summary>
       Public Function CreateFileNameDefinitionProperty(activityDesigner As ActivityDesigner, propertyName As String) As SelectedSectionProperty(Of FileNameDefinitionSectionBase)
           Dim profile = _activitySection.RootSection.Profile
           If profile Is Nothing Then Return Nothing

           Return ActivityDesignerSelectedSectionProperty(Of FileNameDefinitionSectionBase).Create(_serviceContainer, activityDesigner,
                           Function() profile.Root.FileNames.Children.Select(Function(s) DirectCast(s, FileNameDefinitionSectionBase)),
                           Function(what) profile.Root.FileNames.AddChild(Of FileNameDefinitionSection)(Nothing, Nothing, Nothing),
                           Function(section) New Internal.SelectedSection(Of FileNameDefinitionSectionBase)(_serviceContainer, section, Function() section.Name),
                           propertyName, Nothing)
       End Function

       ''' <summary>
       ''' Offers every generator in AllNumberGenerators and adds new ones under NumberGenerators,
       ''' requesting the base type NumberGeneratorSectionBase from AddChild.
       ''' </summary>
       Public Function CreateNumberGeneratorProperty(activityDesigner As ActivityDesigner, propertyName As String) As SelectedSectionProperty(Of NumberGeneratorSectionBase)
           Dim profile = _activitySection.RootSection.Profile
           If profile Is Nothing Then Return Nothing

           Return ActivityDesignerSelectedSectionProperty(Of NumberGeneratorSectionBase).Create(_serviceContainer, activityDesigner,
                           Function() profile.Root.NumberGenerators.AllNumberGenerators.Select(Function(s) s),
                           Function(what) profile.Root.NumberGenerators.AddChild(Of NumberGeneratorSectionBase)(Nothing, Nothing, Nothing),
                           Function(section) New Internal.SelectedSection(Of NumberGeneratorSectionBase)(_serviceContainer, section, Function() section.Name),
                           propertyName, Nothing)
       End Function


       ''' <summary>
       ''' Reads the custom activity list from the shared ActivityFactoryBase instance; it does not
       ''' depend on this helper's profile or activity section.
       ''' </summary>
       Public Function GetCustomActivities() As IEnumerable(Of CustomActivityInfo)
		Return ActivityFactoryBase.Instance.CustomActivities
	End Function

End Class
