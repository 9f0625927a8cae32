' Exposes the application's assembly metadata as read-only strings for binding, with real values
' at run time and placeholder text while a designer hosts the object. Each getter first reads the
' private IsInDesignMode property. That property caches its answer in a nullable field, so the
' designer check runs once per instance. The class derives from DependencyObject because
' DesignerProperties.GetIsInDesignMode takes one, which is how the check is made.
#Region " Imports "

Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows

#End Region

Public Class AssemblyInfoWrapper
    Inherits DependencyObject

#Region " Properties "

    '  Declare a Private variable to hold a value we'll provide access to through the public Property procedures
    '  Declare this variable OUTSIDE of the public property so its value persists outside its scope
    Private _isInDesignMode As Boolean?

    Public ReadOnly Property CompanyName() As String
        Get
            ' In design mode GetCurrentMethod returns the property's getter, whose compiled name
            ' is "get_CompanyName", so that text is what a designer shows in place of the real
            ' value.
            If Me.IsInDesignMode Then
                Return MethodInfo.GetCurrentMethod.Name
            Else
                Return My.Application.Info.CompanyName
            End If
        End Get
    End Property

    Public ReadOnly Property Copyright() As String
        Get
            If Me.IsInDesignMode Then
                Return MethodInfo.GetCurrentMethod.Name
            Else
                Return My.Application.Info.Copyright
            End If
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            If Me.IsInDesignMode Then
                Return MethodInfo.GetCurrentMethod.Name
            Else
                Return My.Application.Info.Description
            End If
        End Get
    End Property

    Public ReadOnly Property ProductName() As String
        Get
            If Me.IsInDesignMode Then
                Return MethodInfo.GetCurrentMethod.Name
            Else
                Return My.Application.Info.ProductName
            End If
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            If Me.IsInDesignMode Then
                Return MethodInfo.GetCurrentMethod.Name
            Else
                Return My.Application.Info.Title
            End If
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            If Me.IsInDesignMode Then
                Return MethodInfo.GetCurrentMethod.Name
            Else
                Return My.Application.Info.Version.ToString
            End If
        End Get
    End Property

    Private ReadOnly Property IsInDesignMode() As Boolean
        Get
            ' Nothing means not yet checked; after the first read the field holds True or False,
            ' so later reads skip the designer query.
            If _isInDesignMode Is Nothing Then
                _isInDesignMode = DesignerProperties.GetIsInDesignMode(Me)
            End If
            Return _isInDesignMode
        End Get
    End Property

#End Region

End Class
