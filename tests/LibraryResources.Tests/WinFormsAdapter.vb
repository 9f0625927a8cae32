Imports System.Windows.Forms
Imports SolbeLia.Library.Resources

''' <summary>
''' Shows a WinForms form to TranslateForm as IForm: the caption is the form's Text, each control
''' is found by its Name, and tooltips come from the form's ToolTip.
''' </summary>
Public Class WinFormsForm
    Implements IForm

    Private ReadOnly _form As Form
    Private ReadOnly _toolTip As ToolTip

    Public Sub New(form As Form, toolTip As ToolTip)
        _form = form
        _toolTip = toolTip
    End Sub

    Public ReadOnly Property Name As String Implements IForm.Name
        Get
            Return _form.Name
        End Get
    End Property

    Public Property Caption As String Implements IForm.Caption
        Get
            Return _form.Text
        End Get
        Set(value As String)
            _form.Text = value
        End Set
    End Property

    Public ReadOnly Property Controls As IControl() Implements IForm.Controls
        Get
            Return (From c As Control In _form.Controls Select CType(New WinFormsControl(c, _toolTip), IControl)).ToArray()
        End Get
    End Property

    Private Class WinFormsControl
        Implements IControl

        Private ReadOnly _control As Control
        Private ReadOnly _toolTip As ToolTip

        Public Sub New(control As Control, toolTip As ToolTip)
            _control = control
            _toolTip = toolTip
        End Sub

        Public ReadOnly Property Name As String Implements IControl.Name
            Get
                Return _control.Name
            End Get
        End Property

        Public Property Caption As String Implements IControl.Caption
            Get
                Return _control.Text
            End Get
            Set(value As String)
                _control.Text = value
            End Set
        End Property

        Public Property Tooltip As String Implements IControl.Tooltip
            Get
                Return _toolTip.GetToolTip(_control)
            End Get
            Set(value As String)
                _toolTip.SetToolTip(_control, value)
            End Set
        End Property
    End Class
End Class
