''' <summary>
''' Values are implicit, starting at 0 with Standalone. Reordering the members changes the
''' number behind any stored or compared value.
''' </summary>
Public Enum ApplicationHostType
    ''' <summary>
    ''' Application runs as a standalone program.
    ''' </summary>
    Standalone

    ''' <summary>
    ''' Application runs as an add-in for another application.
    ''' </summary>
    AddIn

    ''' <summary>
    ''' Application runs as a background process.
    ''' </summary>
    Console

    ''' <summary>
    ''' Application runs as a Windows service.
    ''' </summary>
    Service

    ''' <summary>
    ''' Application runs as a standalone trial version.
    ''' </summary>
    TrialVersion

    ''' <summary>
    ''' Application runs inside AutoCAD.
    ''' </summary>
    AutoCAD

    ''' <summary>
    ''' Application runs inside a GarneRia host.
    ''' </summary>
    GarneRia

    ''' <summary>
    ''' Application runs in a debug runner.
    ''' </summary>
    DebugRunner

    ''' <summary>
    ''' Application runs as a plug-in of a CAD program.
    ''' </summary>
    Plugin

    ''' <summary>
    ''' Application runs in a native (non-.NET) client.
    ''' </summary>
    NativeClient
End Enum
