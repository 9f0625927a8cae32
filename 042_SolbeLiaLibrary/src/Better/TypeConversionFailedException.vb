' Exception that can carry the command and the settings property involved in a failed type
' conversion.
Imports System.Configuration
Imports System.Runtime.Serialization

Namespace Better

  <Serializable>
  Public Class TypeConversionFailedException
    Inherits CommandLineParserException

    Private ReadOnly _command As Command

    Private ReadOnly _setting As SettingsProperty

    Public Sub New(ByVal message As String, ByVal inner As Exception, ByVal command As Command, ByVal setting As SettingsProperty)
      MyBase.New(message, inner)
      _command = command
      _setting = setting
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
      MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Restores only base state. Command and Setting are Nothing after deserialization, as they are
    ''' with the two-argument constructor.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Public ReadOnly Property Command As Command
      Get
        Return _command
      End Get
    End Property

    Public ReadOnly Property Setting As SettingsProperty
      Get
        Return _setting
      End Get
    End Property
  End Class

End Namespace
