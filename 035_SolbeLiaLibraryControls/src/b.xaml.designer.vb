Option Strict On
Option Explicit On


Partial Public Class b
    Inherits System.Windows.Controls.UserControl

    '''<summary>
    '''ExpressionEditor2 Name Field
    '''</summary>
    Friend WithEvents ExpressionEditor2 As Global.SolbeLia.Library.Controls.b

    '''<summary>
    '''RicherTextBox1 Name Field
    '''</summary>
    Friend WithEvents RicherTextBox1 As Global.SolbeLia.Library.Controls.ExpressionTextBox
End Class
