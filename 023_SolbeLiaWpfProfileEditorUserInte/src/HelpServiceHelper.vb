Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports RibbonPrimitives = QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls

''' <summary>
''' Starts the help service
''' </summary>
Public Class HelpServiceHelper

    ''' <summary>
    ''' Performs the lookup and launches a help file based on the keyword found in context.
    ''' </summary>
    Public Shared Function ShowHelp() As Boolean
        'get the current mouse element
        Dim directlyOver As Visual = TryCast(Mouse.DirectlyOver, Visual)

        'walk the visual tree up until an object is found with an menu item
        While Not directlyOver Is Nothing
            ' Visuals that are not FrameworkElements are passed over, but the walk continues
            ' through them.
            Dim element As FrameworkElement = TryCast(directlyOver, FrameworkElement)
            If element IsNot Nothing Then
                ' Per element, the order is: DataContext first, then the Command of an Quanenia
                ' ribbon button, a WPF ButtonBase, or a MenuItem. The first IHelpContextItem
                ' found wins.
                Dim help = TryCast(element.DataContext, IHelpContextItem)
                If help Is Nothing Then
                    Dim ribbonButton As RibbonPrimitives.ButtonBase = TryCast(element, RibbonPrimitives.ButtonBase)
                    If ribbonButton IsNot Nothing Then
                        help = TryCast(ribbonButton.Command, IHelpContextItem)
                    End If
                End If

                If help Is Nothing Then
                    Dim controlButton = TryCast(element, ButtonBase)
                    If controlButton IsNot Nothing Then
                        help = TryCast(controlButton.Command, IHelpContextItem)
                    End If
                End If
                If help Is Nothing Then
                    Dim menuEntry As MenuItem = TryCast(element, MenuItem)
                    If menuEntry IsNot Nothing Then
                        help = TryCast(menuEntry.Command, IHelpContextItem)
                    End If
                End If

                ' Stops at the innermost element that offers help. True means help was shown.
                If Not help Is Nothing Then
                    help.ShowHelp()
                    Return True
                End If

            End If
            ' Only the visual tree is followed. The walk ends with False at the root, or when
            ' the parent is not a Visual.
            directlyOver = TryCast(VisualTreeHelper.GetParent(directlyOver), Visual)
        End While

        Return False
    End Function

End Class
