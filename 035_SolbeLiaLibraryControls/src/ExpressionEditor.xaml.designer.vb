Option Strict On
Option Explicit On


Partial Public Class ExpressionEditor
    Inherits System.Windows.Controls.UserControl

    '''<summary>
    '''ExpressionEditor1 Name Field
    '''</summary>
    Friend WithEvents ExpressionEditor1 As Global.SolbeLia.Library.Controls.ExpressionEditor

    '''<summary>
    '''RicherTextBox1 Name Field
    '''</summary>
    Friend WithEvents RicherTextBox1 As Global.SolbeLia.Library.Controls.ExpressionTextBox
End Class
