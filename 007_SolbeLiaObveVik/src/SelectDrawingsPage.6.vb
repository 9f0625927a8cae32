' Declares SelectDrawingsPage as a ProfileWizardPage; its regions hold no members, so what it does
' comes from ProfileWizardPage.
Option Explicit On

Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Common.PathCommon
Imports SolbeLia.Interfaces.Cad.Extensions
Imports SolbeLia.Library.Xml

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Imports Microsoft.Win32

Imports SolbeLia.ObveVik.View.Dialogs

Namespace SolbeLia.ObveVik

    Public Class SelectDrawingsPage
        Inherits ProfileWizardPage

#Region "Properties"


#End Region

#Region "Internal Functions"


#End Region

#Region "Helper Functions"

#End Region

    End Class
End Namespace
