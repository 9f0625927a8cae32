Imports SolbeLia.Interfaces.Application
Imports System.Reflection
Imports System.IO

Public Class ViewFactory
	Implements IViewFactory

	Private ReadOnly _parentAssembly As Assembly
	Private _defaultFilter As String
	Private _theme As String

	''' <summary>
	''' Maps each filter to a map from presenter type to view type; the String.Empty key holds views
	''' registered without a filter.
	''' </summary>
	Private ReadOnly _allViewTypes As New Dictionary(Of String, Dictionary(Of Type, Type))

	Public Sub New(parentAssembly As Assembly, defaultFilter As String)
		_parentAssembly = parentAssembly
		Me._defaultFilter = defaultFilter
	End Sub

	Public ReadOnly Property DefaultFilter As String Implements IViewFactory.DefaultFilter
		Get
			Return _defaultFilter
		End Get
	End Property

	Public ReadOnly Property Theme As String Implements IViewFactory.Theme
		Get
			Return _theme
		End Get
	End Property

	''' <summary> Attempts to create a view interface from the given objects and filter. </summary>
	''' <remarks> 12/15/2022. </remarks>
	''' <param name="presenterType"> Type of the presenter. </param>
	''' <param name="filter">        Specifies the filter. </param>
	''' <returns> Type of the view. </returns>
	Private Function GetViewType(presenterType As Type, filter As String) As Type
		Dim typeDictionary As Dictionary(Of Type, Type)

		' An empty or unknown filter falls back to the unfiltered views. Initialize must run
		' first, or these lookups throw KeyNotFoundException.
		If String.IsNullOrEmpty(filter) OrElse _allViewTypes.ContainsKey(filter) = False Then
			typeDictionary = _allViewTypes(String.Empty)
		Else
			typeDictionary = _allViewTypes(filter)
		End If

		' The default filter wins over the requested one. For example, with default "Main" and
		' request "Print", a presenter mapped under both gets its "Main" view.
		If _allViewTypes(_defaultFilter).ContainsKey(presenterType) Then
			' The default filter is always the first preference to ALL other filters
			Return _allViewTypes(_defaultFilter)(presenterType)
		ElseIf typeDictionary.ContainsKey(presenterType) Then
			Return typeDictionary(presenterType)
		Else
			' No view type was found for the presenterType and filter combination
			Return Nothing
		End If

	End Function

	''' <summary> Creates a view for a given presenter type and filter. </summary>
	''' <remarks> 12/15/2022. </remarks>
	''' <param name="presenter"> The presenter. </param>
	''' <param name="filter">    Specifies the filter. </param>
	''' <returns> The new view. </returns>
	Public Function CreateView(presenter As IPresenter, filter As String) As IView Implements IViewFactory.CreateView
		If presenter Is Nothing Then Throw New ArgumentNullException("presenter")
		Dim returnView As IView
		Dim viewType As Type

		'try and get a view based on the presenters type directly
		Dim presenterType As Type = presenter.GetType

		' Walks from the concrete presenter type up through its base classes; the first type with
		' a mapping wins, so a mapping for a derived type beats one for its base.
		Do
			viewType = GetViewType(presenterType, filter)
			presenterType = presenterType.BaseType
		Loop Until (viewType IsNot Nothing) Or (presenterType Is Nothing)

		If viewType Is Nothing Then

			'..if not found use its interfaces for a view type
			Dim interfaceTypes As Type() = presenter.GetType.GetInterfaces

			For Each interfaceType In interfaceTypes
				viewType = GetViewType(interfaceType, filter)
				If viewType IsNot Nothing Then
					Exit For
				End If
			Next
		End If

		If viewType IsNot Nothing Then
			Dim newView As IView = Nothing

			' A failed construction, or a type that is not an IView, is traced and yields Nothing
			' rather than an exception.
			Try
				'..create the view
				newView = DirectCast(Activator.CreateInstance(viewType), IView)

			Catch ex As Exception
				Trace.Write(ex)
			End Try

			'..hook the view and presenter together
			If newView IsNot Nothing Then
				newView.Presenter = presenter
			End If

			returnView = newView
		Else
			returnView = Nothing
		End If

		Return returnView
	End Function

	Public Function CreateView(presenter As IPresenter) As IView Implements IViewFactory.CreateView
		' With no filter, the default-filter views are tried first and then the unfiltered views.
		Return CreateView(presenter, Nothing)
	End Function

	''' <summary> Initializes this object. </summary>
	''' <remarks> 12/15/2022. </remarks>
	''' <param name="theme"> . </param>
	Public Sub Initialize(theme As String) Implements IViewFactory.Initialize

		Me._theme = theme

		' Clears all mappings, including those added by earlier AddViewsFromAssembly calls, so
		' every assembly is rescanned with the new theme.
		_allViewTypes.Clear()

		'Add the Dictionary which will hold all views regardless of filter
		_allViewTypes.Add(String.Empty, New Dictionary(Of Type, Type))

		'Add the default filter if not already present
		If _allViewTypes.ContainsKey(DefaultFilter) = False Then
			_allViewTypes.Add(DefaultFilter, New Dictionary(Of Type, Type))
		End If

		' Only the parent assembly's own directory is searched; subdirectories are not.
		Dim applicationDirectory As DirectoryInfo = New DirectoryInfo(Path.GetDirectoryName(Me._parentAssembly.Location))
		Dim filesFound As IEnumerable(Of FileInfo) = applicationDirectory.GetFiles("SolbeLia.Wpf.*.UserInterface.dll")
		filesFound = filesFound.Union(applicationDirectory.GetFiles("SolbeLia.*.*Extension.dll"))

		For Each file In filesFound
			Dim possibleAssembly As Assembly
			' An assembly that fails to load is traced and skipped, and the scan carries on with
			' the other files.
			Try
				possibleAssembly = Assembly.LoadFrom(file.FullName)
			Catch ex As Exception
				Trace.WriteLine(String.Format(Globalization.CultureInfo.CurrentCulture, "Could not load assembly {0}: {1}", file.Name, ex.Message))
				possibleAssembly = Nothing
			End Try
			If possibleAssembly IsNot Nothing Then
				AddViewsFromAssembly(possibleAssembly)
			End If
		Next

	End Sub

	''' <summary> Adds the views from assembly to '. </summary>
	''' <remarks> 12/15/2022. </remarks>
	''' <param name="assembly"> The assembly. </param>
	Public Sub AddViewsFromAssembly(assembly As Assembly) Implements IViewFactory.AddViewsFromAssembly
		' Only assemblies marked with ViewAssemblyAttribute are scanned for views.
		Dim viewAttributes = assembly.GetCustomAttributes(GetType(ViewAssemblyAttribute), False)
		If viewAttributes IsNot Nothing AndAlso viewAttributes.Length > 0 Then
			Dim assemblyTypes() As Type = {}
			' If GetTypes throws, nothing is registered from this assembly.
			Try
				assemblyTypes = assembly.GetTypes
			Catch ex As Exception
				Trace.WriteLine("Failed to read types from: " & assembly.FullName)
				Trace.WriteLine(ex.Message)
			End Try

			For Each possibleViewType In assemblyTypes
				Dim representsAttributes = possibleViewType.GetCustomAttributes(GetType(RepresentsAttribute), False)

				If representsAttributes IsNot Nothing AndAlso representsAttributes.Count > 0 Then
					'Now we've found a possible view...
					'We can use this type if it has a view attribute with the correct theme or no theme.

					Dim themeAttributes = possibleViewType.GetCustomAttributes(GetType(ThemeAttribute), False).Cast(Of ThemeAttribute)

					' A view with no ThemeAttribute fits every theme. One with ThemeAttributes is
					' kept only if one of them equals an attribute built from the current theme.
					If themeAttributes.Count > 0 Then

						Dim currentThemeAttribute As New ThemeAttribute(_theme)

						If themeAttributes.Contains(currentThemeAttribute) = False Then Continue For 'to next possible view type
					End If

					'Then we check that it contains a RepresentsAttribute which is going to be used for all keying...
					Dim firstRepresentsAttribute As RepresentsAttribute = DirectCast(representsAttributes.First, RepresentsAttribute)

					'Then look for whether it is an icontrolui SolbeLia.Interfaces.Application.IView
					Dim isIView As Boolean = False
					Dim possibleInterfaces = possibleViewType.GetInterfaces

					If possibleInterfaces IsNot Nothing AndAlso possibleInterfaces.Count > 0 Then
						For Each possibleInterface In possibleInterfaces
							' Any implemented interface that is IView or derives from it
							' qualifies.
							If GetType(IView).IsAssignableFrom(possibleInterface) Then
								isIView = True
								Exit For
							End If
						Next
					End If

					'Then look for a paramaterless constructor
					Dim parameterlessConstructor = possibleViewType.GetConstructor(New Type() {})
					Dim hasParameterlessConstructor As Boolean = False
					If parameterlessConstructor IsNot Nothing Then
						hasParameterlessConstructor = True
					End If

					If isIView And hasParameterlessConstructor Then

						'Then we can add it to our list of views
						'First trying to add it to each filter if a filter has been specified...
						For Each representsEntry As RepresentsAttribute In representsAttributes
							Dim typeDictionary As Dictionary(Of Type, Type)

							If String.IsNullOrEmpty(representsEntry.Filter) Then
								typeDictionary = _allViewTypes(String.Empty)

							ElseIf _allViewTypes.ContainsKey(representsEntry.Filter) Then
								'...if not always adding it to the 'allviews' dictionary
								typeDictionary = _allViewTypes(representsEntry.Filter)
							Else
								typeDictionary = New Dictionary(Of Type, Type)
								_allViewTypes.Add(representsEntry.Filter, typeDictionary)
							End If

							'..only if a view class for this presenter is not already mapped does this one get added
							If typeDictionary.ContainsKey(representsEntry.PresenterType) = False Then
								typeDictionary.Add(representsEntry.PresenterType, possibleViewType)
							End If

						Next

					End If

				End If
			Next
		End If

	End Sub

End Class
