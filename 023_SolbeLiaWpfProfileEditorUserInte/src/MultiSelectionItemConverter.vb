Imports System.Windows
Imports System.Windows.Data
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports SolbeLia.ObveVik
Imports System.Globalization

''' <summary>
''' Represents a converter that converts to and from MultiSelectionValueItem objects. The converter will
''' populate the names and tooltips with translations from the presenter's service container.
''' </summary>
<ValueConversion(GetType(Object), GetType(SolbeLia.ProfileEditor.MultiSelectionValueItem))> _
Public Class MultiSelectionItemConverter

    Implements IValueConverter

    ''' <summary>
    ''' Friend constructor. Instances come from MultiSelectionItemConverterExtension, which
    ''' wires up the translation provider.
    ''' </summary>
    Friend Sub New()

    End Sub

    ''' <summary>
    ''' Stays Nothing until the root element's DataContext yields a presenter. Until then
    ''' Translate falls back to ToString for both texts.
    ''' </summary>
    Private _tp As ITranslationProvider
    ''' <summary>
    ''' An translation provider from which display and tooltip strings are extracted.
    ''' </summary>
    Friend Property TranslationProvider As ITranslationProvider
        Get
            Return _tp
        End Get
        Set(ByVal value As ITranslationProvider)
            _tp = value
        End Set
    End Property

    ''' <summary>
    ''' Given an object (an enum or a value type) convert into a MultiSelectionValueItem
    ''' </summary>
    ''' <param name="value">The object </param>
    ''' <param name="targetType">The type that the object should be given (we don't care about this directly</param>
    ''' <param name="parameter">A paramter</param>
    ''' <param name="culture">The current culture</param>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        'null items should never appear in multi-select selectors, since you can't deselect all
        If value Is Nothing Then Return New NullPlaceholder

        'array
        Dim arrayValue = TryCast(value, System.Array)
        ' Returns a deferred LINQ query, so Translate runs each time the result is enumerated,
        ' using whichever provider is set at that moment.
        If (Not arrayValue Is Nothing) Then
            Return From item As Object In arrayValue Select Translate(item)
        End If

        'convert any IEnumerables
        If GetType(System.Collections.IEnumerable).IsAssignableFrom(value.GetType) Then
            ' The cast to IEnumerable(Of Object) succeeds only for sequences of reference
            ' types. A List(Of Integer) fails it and is translated below as a single item.
            Dim sequence = TryCast(value, IEnumerable(Of Object))
            If Not sequence Is Nothing Then
                Return From item As Object In sequence Select Translate(item)
            End If
        End If

        'all other objects
        Return (Translate(value))
    End Function

    Private Function Translate(ByVal value As Object) As MultiSelectionValueItem
        'translate using the translation provider
        If TranslationProvider Is Nothing AndAlso value IsNot Nothing Then
            Return New MultiSelectionValueItem With {.DisplayName = value.ToString, .ToolTip = value.ToString, .Value = value}
        End If

        If TypeOf value Is [Enum] Then
            ' For enum type Mode with member Fast, the keys are Enums.Mode.Fast.DisplayName
            ' and Enums.Mode.Fast.ToolTip. The display-name call passes the member name with a
            ' missing-translation marker, and the tooltip call passes the plain member name.
            Dim keyBase = String.Format("Enums.{0}.{1}", value.GetType.Name, value.ToString) 'Enums.CableBrowse.Branching
            Dim dn As String = TranslationProvider.Translate(keyBase & ".DisplayName", value.ToString & " ** translation missing")
            Dim tt As String = TranslationProvider.Translate(keyBase & ".ToolTip", value.ToString)
            Return New MultiSelectionValueItem With {.DisplayName = dn, .ToolTip = tt, .Value = value}

        ElseIf value Is Nothing Then
            'create a default representation of a null
            Dim ns As String = "( Not selected )"
            ' Reached for null elements inside a sequence. A top-level null never gets here
            ' because Convert turns it into a NullPlaceholder first.
            Return New MultiSelectionValueItem With {.DisplayName = ns, .ToolTip = ns, .Value = Nothing}
        Else
            Return New MultiSelectionValueItem With {.DisplayName = value.ToString, .ToolTip = value.ToString, .Value = value}
        End If
    End Function

    ''' <summary>
    ''' Mirrors Convert. A placeholder becomes null, a sequence of items becomes a deferred
    ''' sequence of their Values, and a single item becomes its Value. Anything else passes
    ''' through unchanged.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        If (TypeOf value Is NullPlaceholder) Then
            Return Nothing
        End If

        'convert null item exposed in UI into an actual null object
        Dim multipleMultiSelectionValueItems = TryCast(value, IEnumerable(Of MultiSelectionValueItem))
        If Not multipleMultiSelectionValueItems Is Nothing Then
            Return (From multiSelectionValueItem As MultiSelectionValueItem In multipleMultiSelectionValueItems Select itemValue = multiSelectionValueItem.Value)

        Else
            Dim singleMultiSelectionValueItem = TryCast(value, MultiSelectionValueItem)
            If singleMultiSelectionValueItem Is Nothing Then
                Return value
            ElseIf (TypeOf singleMultiSelectionValueItem.Value Is NullPlaceholder) Then
                Return Nothing
            Else
                Return singleMultiSelectionValueItem.Value
            End If

        End If
    End Function

End Class

''' <summary>
''' Retrieve a multiselect item converter. The extension will bind the translationprovider to the dataconext of the rootobject, which should be
''' a framework element, contained inside a definitative path of presenters all the way to the top.
''' </summary>
Public Class MultiSelectionItemConverterExtension
    Inherits System.Windows.Markup.MarkupExtension

    ''' <summary>
    ''' Each markup use builds its own converter and takes its translation provider from the
    ''' XAML root's DataContext.
    ''' </summary>
    Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
        Dim rootObject = CType(serviceProvider.GetService(GetType(System.Xaml.IRootObjectProvider)), System.Xaml.IRootObjectProvider)
        Dim rootElement = TryCast(rootObject.RootObject, FrameworkElement)
        Dim globalConverter = New MultiSelectionItemConverter
        ' Reads the DataContext each time it runs, so it reflects the current value. A
        ' DataContext that is not an IPresenter yields no provider.
        Dim FindDataContext = Function() As ITranslationProvider
                                  Dim presenter = TryCast(rootElement.DataContext, IPresenter)
                                  If presenter Is Nothing Then
                                      Return Nothing
                                  Else
                                      Return presenter.ServiceContainer.GetService(Of ITranslationProvider)()
                                  End If
                              End Function

        ' If the root is not a FrameworkElement, the converter is returned without a provider
        ' and falls back to ToString.
        If Not rootElement Is Nothing Then
            ' When the DataContext starts out null, the handler stays attached and refreshes
            ' the provider on every later change. When it is already set, later changes are
            ' not tracked.
            If rootElement.DataContext Is Nothing Then
                'if the datacontext of the XAML element is not available, wait for it to become available
                AddHandler rootElement.DataContextChanged, Sub()
                                                               globalConverter.TranslationProvider = FindDataContext()
                                                           End Sub
            Else
                globalConverter.TranslationProvider = FindDataContext()
            End If
        End If

        Return globalConverter
    End Function


End Class
