' Describes a form and its named controls, whose caption and tooltip texts a translator reads and
' overwrites.
Option Explicit On
Option Strict On
Public Interface IControl

    ReadOnly Property Name() As String
    Property Caption() As String
    Property Tooltip() As String

End Interface

Public Interface IForm
    ReadOnly Property Name() As String
    Property Caption() As String
    ReadOnly Property Controls() As IControl()

End Interface
