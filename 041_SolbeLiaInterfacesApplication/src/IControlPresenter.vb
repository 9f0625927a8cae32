Imports System.Windows

''' <summary>
''' Width and Height are Doubles, as in WPF layout. Id identifies the control among others.
''' </summary>
Public Interface IControlPresenter
    Inherits IPresenter

    ''' <summary>
    ''' Gets the control ID.
    ''' </summary>
    ReadOnly Property Id As String

    ''' <summary>
    ''' Gets the control width.
    ''' </summary>
    ReadOnly Property Width As Double

    ''' <summary>
    ''' Gets the control height.
    ''' </summary>
    ReadOnly Property Height As Double

    ''' <summary>
    ''' Gets the control's tooltips.
    ''' </summary>
    ReadOnly Property ToolTip As String

End Interface
