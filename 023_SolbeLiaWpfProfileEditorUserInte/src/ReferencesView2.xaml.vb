Option Strict On
Option Explicit On

''' <summary>
''' Interaction logic for ReferencesView2.xaml
''' </summary>
Partial Public Class ReferencesView2

End Class
