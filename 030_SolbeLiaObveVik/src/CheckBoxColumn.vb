Imports System.ComponentModel.Design
Imports System.Windows
Imports System.Windows.Controls
' Imports Microsoft.Windows.Controls

''' <summary>
''' Data grid check box column.
'''</summary>

Public Class CheckBoxColumn
    Inherits System.Windows.Controls.DataGridCheckBoxColumn
End Class
