Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' Describes a mode type: its key is the type's full name, and its texts come from the
    ''' application's translations under "Modes.TypeName".
    ''' </summary>
    Public Class ApplicationModeDescriptor
        Implements IApplicationModeDescriptor

        Private ReadOnly _application As IApplication
        Private ReadOnly _modeType As Type
        Private ReadOnly _modeAttribute As ModeAttribute

        Public Sub New(application As IApplication, modeType As Type)
            If modeType Is Nothing Then Throw New ArgumentNullException(NameOf(modeType))
            _application = application
            _modeType = modeType
            _modeAttribute = modeType.GetCustomAttributes(GetType(ModeAttribute), False).Cast(Of ModeAttribute).FirstOrDefault()
        End Sub

        Private Function Translate(part As String, defaultValue As String) As String
            Dim translator As ITranslationProvider = Nothing
            If _application IsNot Nothing Then translator = _application.GetService(Of ITranslationProvider)()
            If translator Is Nothing Then Return defaultValue
            Return translator.Translate(String.Format("Modes.{0}.{1}", _modeType.Name, part), defaultValue)
        End Function

        Public ReadOnly Property Key As String Implements IApplicationModeDescriptor.Key
            Get
                Return _modeType.FullName
            End Get
        End Property

        Public ReadOnly Property ModeType As Type Implements IApplicationModeDescriptor.ModeType
            Get
                Return _modeType
            End Get
        End Property

        Public ReadOnly Property ModeAttribute As ModeAttribute Implements IApplicationModeDescriptor.ModeAttribute
            Get
                Return _modeAttribute
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IApplicationModeDescriptor.Name
            Get
                Return Translate("Header", _modeType.Name)
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IApplicationModeDescriptor.Description
            Get
                Return Translate("Description", String.Empty)
            End Get
        End Property

        Public ReadOnly Property ToolTip As String Implements IApplicationModeDescriptor.ToolTip
            Get
                Return Translate("ToolTip", String.Empty)
            End Get
        End Property

        Public ReadOnly Property IconResourceKey As String Implements IApplicationModeDescriptor.IconResourceKey
            Get
                Return _modeType.Name
            End Get
        End Property

    End Class

End Namespace
