' Stands in for the licence activation web service: a console host for RefusingActivationService.
' Usage: ActivationService.exe [prefix], by default http://127.0.0.1:8099/. Enter stops it.
Module Program

    Sub Main(args As String())
        Dim prefix = If(args.Length > 0, args(0), "http://127.0.0.1:8099/")
        Using service As New RefusingActivationService(prefix)
            service.Start()
            Console.WriteLine("Activation service stand-in listening on {0}; it refuses every activation. Press Enter to stop.", prefix)
            Console.ReadLine()
        End Using
    End Sub

End Module
