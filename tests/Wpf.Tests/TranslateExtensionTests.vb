Imports System.Globalization
Imports System.IO
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup
Imports Microsoft.Practices.Unity
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Resources
Imports SolbeLia.Wpf.MarkupExtensions
Imports Xunit

Public Class TranslateExtensionTests

    Public Shared ReadOnly CaptionProperty As DependencyProperty =
        DependencyProperty.Register("Caption", GetType(String), GetType(TranslateExtensionTests))

    Shared Sub New()
        ' The host's part: the program's string resource, in its current language, is the container's translation provider.
        Dim strings As New StringResource()
        strings.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Strings.xml"))
        DirectCast(strings, ITranslationProvider).CurrentLanguage = New CultureInfo("en-US")
        SolbeLia.EnterpriseLibrary.Unity.CurrentContainer.RegisterInstance(Of ITranslationProvider)(strings)
    End Sub

    Private Shared Function Provide(extension As TranslateExtension, element As FrameworkElement) As Translate
        Dim binding = Assert.IsType(Of Binding)(extension.ProvideValue(New Target(element, CaptionProperty)))
        Return Assert.IsType(Of Translate)(binding.Source)
    End Function

    ''' <summary>
    ''' Job 3: {Translate} on a named element's property, under a RootPath, looks up
    ''' "RootPath.NameType.Property" through the container's provider; a leading "&amp;" becomes the
    ''' WPF access-key mark "_".
    ''' </summary>
    <Fact>
    Public Sub KeyBuiltFromRootPathNameAndPropertyIsTranslated()
        Dim save As New FrameworkElement With {.Name = "save"}
        TranslateExtension.SetRootPath(save, "Dialogs")

        Dim translate = Provide(New TranslateExtension(), save)

        Assert.Equal("Dialogs.saveFrameworkElement.Caption", translate.Key)
        Assert.Equal("_Save", translate.Value)
    End Sub

    <Fact>
    Public Sub MissingTranslationShowsTheShortKey()
        Dim element As New FrameworkElement()

        Dim translate = Provide(New TranslateExtension("Dialogs.Main.Title"), element)

        Assert.Equal("Main.Title", translate.Value)
    End Sub

    Private Class Target
        Implements IServiceProvider, IProvideValueTarget

        Private ReadOnly _element As Object
        Private ReadOnly _property As Object

        Public Sub New(element As Object, [property] As Object)
            _element = element
            _property = [property]
        End Sub

        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return If(serviceType Is GetType(IProvideValueTarget), Me, Nothing)
        End Function

        Public ReadOnly Property TargetObject As Object Implements IProvideValueTarget.TargetObject
            Get
                Return _element
            End Get
        End Property

        Public ReadOnly Property TargetProperty As Object Implements IProvideValueTarget.TargetProperty
            Get
                Return _property
            End Get
        End Property
    End Class

End Class
