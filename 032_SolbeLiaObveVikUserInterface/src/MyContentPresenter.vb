' Subclasses ContentPresenter without adding or changing any member.
Imports System.Windows.Controls

Public Class MyContentPresenter
    Inherits ContentPresenter


End Class
