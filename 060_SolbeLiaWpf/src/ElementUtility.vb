#Region " Imports "

Imports System.Windows

#End Region ' Imports

Public Class ElementUtility


#Region " Methods "

	''' <summary>
	''' Registers a routed event handler on the target object instance.
	''' </summary>
	''' <param name="target"></param>
	''' <param name="event"></param>
	''' <param name="handler"></param>
	''' <remarks></remarks>
	Public Shared Sub [AddHandler](ByVal target As DependencyObject, ByVal [event] As RoutedEvent, ByVal handler As [Delegate])

		If target Is Nothing Then Throw New ArgumentNullException("target")

		' UIElement, ContentElement and UIElement3D are separate hierarchies, so at most one
		' branch runs; any other DependencyObject is ignored without error.
		Dim e1 As UIElement = TryCast(target, UIElement)
		If Not e1 Is Nothing Then
			e1.AddHandler([event], handler)
		End If

		Dim e2 As ContentElement = TryCast(target, ContentElement)
		If Not e2 Is Nothing Then
			e2.AddHandler([event], handler)
		End If

		Dim e3 As UIElement3D = TryCast(target, UIElement3D)
		If Not e3 Is Nothing Then
			e3.AddHandler([event], handler)
		End If

	End Sub

	''' <summary>
	''' Removes a routed event handle from the target object instance.
	''' </summary>
	''' <param name="target"></param>
	''' <param name="event"></param>
	''' <param name="handler"></param>
	''' <remarks></remarks>
	Public Shared Sub [RemoveHandler](ByVal target As DependencyObject, ByVal [event] As RoutedEvent, ByVal handler As [Delegate])

		If target Is Nothing Then Throw New ArgumentNullException("target")

		' Mirrors AddHandler; removing a handler that was never added changes nothing.
		Dim e0 As UIElement = TryCast(target, UIElement)
		If Not e0 Is Nothing Then
			e0.RemoveHandler([event], handler)
		End If

		Dim e1 As ContentElement = TryCast(target, ContentElement)
		If Not e1 Is Nothing Then
			e1.RemoveHandler([event], handler)
		End If

		Dim e2 As UIElement3D = TryCast(target, UIElement3D)
		If Not e2 Is Nothing Then
			e2.RemoveHandler([event], handler)
		End If

	End Sub

#End Region ' Methods

End Class
