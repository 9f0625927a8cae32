Imports System.ComponentModel.Design
Imports System.Windows
Imports System.Windows.Controls
' Imports Microsoft.Windows.Controls

''' <summary>
''' Data grid text column.
'''</summary>

Public Class TextColumn
    Inherits System.Windows.Controls.DataGridTextColumn
End Class
