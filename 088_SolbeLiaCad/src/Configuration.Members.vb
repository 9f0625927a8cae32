''' <summary>
''' A configuration as the document collection and its components name it.
''' </summary>
Partial Public MustInherit Class Configuration
    Implements Interfaces.IConfigurationInfo

    Private ReadOnly Property IConfigurationInfo_Name As String Implements Interfaces.IConfigurationInfo.Name
        Get
            Return Me.Name
        End Get
    End Property
End Class
