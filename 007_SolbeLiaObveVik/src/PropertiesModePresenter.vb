' Declares the properties-mode presenter as a DocumentManagerModePresenter that implements
' IPropertiesModePresenter; this declaration adds no members, so its behaviour rests on the base
' class.
Option Explicit On

Imports SolbeLia.ObveVik.Settings
Imports SolbeLia.Interfaces.Cad

Imports SolbeLia.Library.Xml
Imports SolbeLia.Library.Xml.XElementCommon
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Common.PathCommon
Imports SolbeLia.Library.FileSystem
Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.Interfaces.Application.LicensingService
Imports SolbeLia.Interfaces.Cad.Extensions

Imports Microsoft.Practices.Unity

Imports System.Reactive.Linq
Imports System.Runtime.CompilerServices

Namespace SolbeLia.ObveVik

    Public Class PropertiesModePresenter
        Inherits DocumentManagerModePresenter
        Implements IPropertiesModePresenter


    End Class
End Namespace
