' Stands in for the VSTO ribbon of Microsoft.Office.Tools.Common (namespace Microsoft.Office.Tools.Ribbon): the
' factory that creates a designer ribbon's tabs, groups and buttons, the ribbon base class with its Load and Close
' events, and the ribbon collection of the Globals class. The controls hold what the code sets on them. The host
' raises Load, Close and a button's Click (RaiseLoad, RaiseClose, PerformClick) as Office does when it shows the
' ribbon, closes it or the user clicks.
Imports System.ComponentModel
Imports System.Drawing

Namespace Microsoft.Office.Tools.Ribbon

    Public Delegate Sub RibbonUIEventHandler(sender As Object, e As RibbonUIEventArgs)
    Public Delegate Sub RibbonControlEventHandler(sender As Object, e As RibbonControlEventArgs)

    ''' <summary>What a ribbon is to the Office host.</summary>
    Public Interface IRibbonExtension
    End Interface

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>Creates the ribbon controls and keeps the ribbons made with it.</summary>
    Public Class RibbonFactory

        Private ReadOnly _ribbons As New List(Of RibbonBase)

        Friend ReadOnly Property Ribbons As IList(Of RibbonBase)
            Get
                Return _ribbons
            End Get
        End Property

        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab()
        End Function

        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup()
        End Function

        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton()
        End Function

    End Class

    Public MustInherit Class RibbonComponent
        Public Property Name As String

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public MustInherit Class RibbonControl
        Inherits RibbonComponent
        Public Property Enabled As Boolean = True
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent
        Public Property Label As String
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent
        Public Property Label As String
        Public ReadOnly Property Items As New List(Of RibbonControl)
    End Class

    Public Class RibbonButton
        Inherits RibbonControl

        Public Property Label As String
        Public Property Image As Image
        Public Property ShowImage As Boolean
        Public Property ControlSize As Microsoft.Office.Core.RibbonControlSize

        Public Event Click As RibbonControlEventHandler

        ''' <summary>The user's click, as the host passes it on; a disabled button takes none.</summary>
        Public Sub PerformClick()
            If Enabled Then RaiseEvent Click(Me, New RibbonControlEventArgs())
        End Sub
    End Class

    Public MustInherit Class RibbonBase
        Inherits Component
        Implements IRibbonExtension

        Private ReadOnly _factory As RibbonFactory

        Protected Sub New(factory As RibbonFactory)
            _factory = factory
            factory.Ribbons.Add(Me)
        End Sub

        Public ReadOnly Property Factory As RibbonFactory
            Get
                Return _factory
            End Get
        End Property

        Public Property Name As String
        Public Property RibbonType As String
        Public ReadOnly Property Tabs As New List(Of RibbonTab)

        Public Event Load As RibbonUIEventHandler
        Public Event Close As EventHandler

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub

        ''' <summary>Raised by the host when it shows the ribbon.</summary>
        Public Sub RaiseLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs())
        End Sub

        ''' <summary>Raised by the host when it closes the ribbon.</summary>
        Public Sub RaiseClose()
            RaiseEvent Close(Me, EventArgs.Empty)
        End Sub

    End Class

    ''' <summary>The ribbons of an add-in, by type.</summary>
    Public MustInherit Class RibbonCollectionBase

        Private ReadOnly _factory As RibbonFactory

        Protected Sub New(factory As RibbonFactory)
            _factory = factory
        End Sub

        Protected Function GetRibbon(Of T As RibbonBase)() As T
            Return _factory.Ribbons.OfType(Of T)().FirstOrDefault()
        End Function

    End Class

End Namespace
