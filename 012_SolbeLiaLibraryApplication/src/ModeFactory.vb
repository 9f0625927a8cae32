Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' Offers the registered modes of an application: mode types marked with ModeAttribute whose
    ''' constructor takes the application. The filter given to Initialize is kept for the host.
    ''' </summary>
    Public Class ModeFactory
        Implements IApplicationModeFactory

        Private ReadOnly _application As IApplication
        Private ReadOnly _modeTypes As New List(Of Type)
        Private _filter As String

        Public Sub New(application As IApplication)
            _application = application
        End Sub

        Public ReadOnly Property Application As IApplication
            Get
                Return _application
            End Get
        End Property

        Public ReadOnly Property Filter As String Implements IApplicationModeFactory.Filter
            Get
                Return _filter
            End Get
        End Property

        Public Overridable Sub Initialize(filter As String) Implements IApplicationModeFactory.Initialize
            _filter = filter
        End Sub

        ''' <summary>
        ''' Offers the modes an assembly declares, of the types the runtime can load.
        ''' </summary>
        Public Sub AddModes(modeAssembly As Reflection.Assembly)
            Dim types As Type()
            Try
                types = modeAssembly.GetTypes()
            Catch ex As Reflection.ReflectionTypeLoadException
                ' Types over a framework the runtime lacks (workflow designers) can't be offered.
                types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
            End Try
            For Each modeType In types
                Try
                    AddMode(modeType)
                Catch ex As TypeLoadException
                End Try
            Next
        End Sub

        Protected Sub AddMode(modeType As Type)
            If _modeTypes.Contains(modeType) OrElse modeType.IsAbstract OrElse Not GetType(IApplicationMode).IsAssignableFrom(modeType) Then Return
            If Not modeType.IsDefined(GetType(ModeAttribute), False) Then Return
            Dim applicationType = _application.GetType()
            If modeType.GetConstructors().Any(Function(c) c.GetParameters().Length = 1 AndAlso c.GetParameters()(0).ParameterType.IsAssignableFrom(applicationType)) Then
                _modeTypes.Add(modeType)
            End If
        End Sub

        Public Function GetAvailableModes() As IApplicationModeDescriptor() Implements IApplicationModeFactory.GetAvailableModes
            Return _modeTypes.Select(Function(t) CType(New ApplicationModeDescriptor(_application, t), IApplicationModeDescriptor)).ToArray()
        End Function

        Public Function CreateMode(descriptor As IApplicationModeDescriptor) As IApplicationMode Implements IApplicationModeFactory.CreateMode
            If Not _modeTypes.Contains(descriptor.ModeType) Then Return Nothing
            Return CType(Activator.CreateInstance(descriptor.ModeType, _application), IApplicationMode)
        End Function

    End Class

    ''' <summary>
    ''' Offers the modes declared in the application's own assembly and, given the attribute that marks
    ''' mode assemblies (ObveVik's ModeAssemblyAttribute), those of the assemblies beside the
    ''' attribute's own that carry it.
    ''' </summary>
    Public Class CallingAssemblyModeFactory
        Inherits ModeFactory

        Private ReadOnly _modeAssemblyAttribute As Type

        Public Sub New(application As IApplication, Optional modeAssemblyAttribute As Type = Nothing)
            MyBase.New(application)
            _modeAssemblyAttribute = modeAssemblyAttribute
        End Sub

        Public Overrides Sub Initialize(filter As String)
            MyBase.Initialize(filter)
            AddModes(Application.GetType().Assembly)
            If _modeAssemblyAttribute Is Nothing Then Return
            ' As ObveVik's ModeFactory finds them: each DLL of the folder that carries the attribute.
            For Each dll In IO.Directory.GetFiles(IO.Path.GetDirectoryName(_modeAssemblyAttribute.Assembly.Location), "*.dll")
                Dim modeAssembly As Reflection.Assembly
                Try
                    modeAssembly = Reflection.Assembly.LoadFrom(dll)
                    If Not modeAssembly.IsDefined(_modeAssemblyAttribute, False) Then Continue For
                Catch ex As Exception
                    ' Not an assembly (native libraries), or one the runtime can't load.
                    Continue For
                End Try
                AddModes(modeAssembly)
            Next
        End Sub

    End Class

End Namespace
