''' <summary>
''' Signals missing or incomplete per-user registry security settings, which the license wrapper's
''' Initialize catches into its Message; each constructor only forwards its message, inner exception
''' or serialization data to Exception.
''' </summary>
<Serializable>
Public Class InvalidRegistrySettingsException

    Inherits Exception

#Region " Constants "

#End Region

#Region " Fields "

#End Region

#Region " Constructors/Destructors "

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Public Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

#Region " Destructors "

#End Region

End Class
