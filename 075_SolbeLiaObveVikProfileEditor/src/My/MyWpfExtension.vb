Namespace My

    ''' <summary>
    ''' My.Application of this WPF program: the running <see cref="Application"/>.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Module MyWpfExtension

        Friend ReadOnly Property Application() As Application
            Get
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property

    End Module

End Namespace
