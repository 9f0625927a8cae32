Namespace Global.SolbeLia.Library.Bootstrap

    ''' <summary>
    ''' An object that hands out the services it holds by their type.
    ''' </summary>
    Public Interface IServiceProvider

        ''' <summary>
        ''' Gets a reference to a service, or Nothing when there is none of this type.
        ''' </summary>
        Function GetService(Of T As Class)() As T

    End Interface

End Namespace
