' Shows help for the element under the mouse pointer by walking up from it through its ancestors.
' At each FrameworkElement, the help item is looked for in the DataContext first. If none is found
' there, it comes from the Command of a ribbon button, then a WPF button, then a menu item. The
' first match shows its help, and the method returns True.
Option Explicit On
Option Strict On


Imports System.Windows.Input

Imports SolbeLia.Interfaces.Application
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls

Public Class HelpServiceHelper

  Public Shared Function ShowHelp() As Boolean
    ' If nothing is under the pointer, the loop is skipped and False is returned.
    Dim dObject = TryCast(Mouse.DirectlyOver, DependencyObject)

    Do Until dObject Is Nothing = True

      Dim oFE = TryCast(dObject, FrameworkElement)
      If oFE IsNot Nothing Then
        ' DataContext is inherited, so the innermost element below a help-enabled DataContext
        ' already matches there.
        Dim oItem = TryCast(oFE.DataContext, IHelpContextItem)
        If oItem Is Nothing = True Then
          Dim oButton = TryCast(oFE, QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.ButtonBase)
          If oButton IsNot Nothing = True Then
            oItem = TryCast(oButton.Command, IHelpContextItem)
          End If
        End If
        If oItem Is Nothing = True Then
          Dim oButton = TryCast(oFE, System.Windows.Controls.Primitives.ButtonBase)
          If oButton IsNot Nothing = True Then
            oItem = TryCast(oButton.Command, IHelpContextItem)
          End If
        End If

        If oItem Is Nothing = True Then
          Dim oMenuItem = TryCast(oFE, MenuItem)
          If oMenuItem IsNot Nothing = True Then
            oItem = TryCast(oMenuItem.Command, IHelpContextItem)
          End If
        End If
        If oItem IsNot Nothing = True Then
          ' The topic is written to trace output before the help is shown.
          Trace.WriteLine(oItem.HelpTopic)
          oItem.ShowHelp()
          Return True
        End If
      End If

      ' The parent of the root is Nothing, which ends the loop. Content elements have no visual
      ' parent, so their logical parent is taken.
      If TypeOf dObject Is Visual OrElse TypeOf dObject Is Media3D.Visual3D Then
        dObject = VisualTreeHelper.GetParent(dObject)
      Else
        dObject = LogicalTreeHelper.GetParent(dObject)
      End If
    Loop

    ' No element on the path offered a help item.
    Return False

  End Function


End Class
