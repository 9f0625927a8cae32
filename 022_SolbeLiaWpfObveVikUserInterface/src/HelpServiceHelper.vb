' Finds help for whatever is under the mouse pointer by walking from that element up through its
' parents until one can supply a help context. At each framework element it tries the data context
' first, then the command of a ribbon button, a standard WPF button and a menu item. The first
' match shows its help and ends the search with True.
Imports SolbeLia.Interfaces.Application
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class HelpServiceHelper

    Public Shared Function ShowHelp() As Boolean
        ' When no element is under the pointer, the loop is skipped and False is returned.
        Dim currentItem = TryCast(Mouse.DirectlyOver, DependencyObject)
        While currentItem IsNot Nothing
            Dim fe = TryCast(currentItem, FrameworkElement)
            If fe IsNot Nothing Then
                ' DataContext is inherited, so an inner element without its own context can
                ' already match through an ancestor's context.
                Dim helpContextItem = TryCast(fe.DataContext, IHelpContextItem)
                If helpContextItem Is Nothing Then
                    'Validate for Batch/Silent Ribbon
                    Dim aBtn = TryCast(fe, QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.ButtonBase)
                    If aBtn IsNot Nothing Then
                        helpContextItem = TryCast(aBtn.Command, IHelpContextItem)
                    End If
                End If
                If helpContextItem Is Nothing Then
                    'Validate for Expression ribbon
                    Dim wpBtn = TryCast(fe, Primitives.ButtonBase)
                    If wpBtn IsNot Nothing Then
                        helpContextItem = TryCast(wpBtn.Command, IHelpContextItem)
                    End If
                End If
                If helpContextItem Is Nothing Then
                    'Validate for Expression menu
                    Dim menuItem = TryCast(fe, MenuItem)
                    ' MenuItem is not a ButtonBase, so its command is checked separately.
                    If menuItem IsNot Nothing Then
                        helpContextItem = TryCast(menuItem.Command, IHelpContextItem)
                    End If
                End If
                If helpContextItem IsNot Nothing Then
                    helpContextItem.ShowHelp()
                    Return True
                End If
            End If
            ' Moves to the visual parent, or the logical parent for content elements. The loop ends at the root.
            If TypeOf currentItem Is Visual OrElse TypeOf currentItem Is Media3D.Visual3D Then
                currentItem = VisualTreeHelper.GetParent(currentItem)
            Else
                currentItem = LogicalTreeHelper.GetParent(currentItem)
            End If
        End While
        ' No element from the pointer up to the root offered help.
        Return False
    End Function

End Class
