Namespace My

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.ExcelAddin.MySettings
            Get
                Return Global.ExcelAddin.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
