Imports System.Resources
Imports System.Reflection
Imports SolbeLia.Interfaces.Application
Imports System.Globalization
Imports System.ComponentModel

''' -----------------------------------------------------------------------------
''' Begin Class:        ResourceManager
''' 
''' <summary>
''' Handles calling assembly specific resource managers and returning the resource 
''' associated with the current language / culture
''' </summary>
''' -----------------------------------------------------------------------------
Public Class ResourceManager
    Implements SolbeLia.Interfaces.Application.IResourceManager

#Region " Private Members "
    ''' <summary>
    ''' One System.Resources.ResourceManager per registered assembly; GetString and GetObject choose
    ''' by the calling assembly and return an empty string or Nothing for one never registered
    ''' instead of throwing.
    ''' </summary>
    Private ReadOnly _resourceManagers As System.Collections.Generic.Dictionary(Of Assembly, System.Resources.ResourceManager) = New System.Collections.Generic.Dictionary(Of Assembly, System.Resources.ResourceManager)()
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Captures the thread's CurrentUICulture once; later
    ''' changes to the thread culture are not followed unless CurrentCulture is set.
    ''' </summary>
    Public Sub New()

        ''                                                                      New App Domain, new culture settings.
        _currentCulture = CultureInfo.CurrentUICulture

    End Sub

    ''' <summary>
    ''' A second registration of the same assembly is ignored even with a different resource path,
    ''' so the first base name stays in effect.
    ''' </summary>
    Public Sub RegisterAssembly(ByVal assembly As Assembly, ByVal resourcePath As String) Implements SolbeLia.Interfaces.Application.IResourceManager.RegisterAssembly
        ''                                                                      Don't register an assembly twice
        If _resourceManagers.ContainsKey(assembly) Then Exit Sub

        ''                                                                      Register the assembly
        _resourceManagers.Add(assembly, New System.Resources.ResourceManager(resourcePath, assembly))
    End Sub

#End Region

#Region " Public Properties "

    ''' -------------------------------------------------------------------------
    ''' Begin property:     IResourceManager.CurrentCulture 
    ''' 
    ''' <summary>
    ''' The culture used to look up resources
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Property CurrentCulture() As System.Globalization.CultureInfo Implements SolbeLia.Interfaces.Application.IResourceManager.CurrentCulture
        Get
            ''                                                                  Return the current culture
            Return _currentCulture
        End Get

        Set(ByVal value As System.Globalization.CultureInfo)
            ''                                                                  Set the current culture
            _currentCulture = value
            OnPropertyChanged(New PropertyChangedEventArgs("CurrentCulture"))
        End Set
    End Property

    Public Sub RegisterCallingAssembly(ByVal resourcePath As String) Implements SolbeLia.Interfaces.Application.IResourceManager.RegisterCallingAssembly
        ' GetCallingAssembly names the assembly of the method that called this one, so a helper in
        ' another assembly registers its own assembly, not its caller's.
        Dim callingAssembly As Assembly = Assembly.GetCallingAssembly()

        ''                                                                      Don't register an assembly twice
        If _resourceManagers.ContainsKey(callingAssembly) Then Exit Sub

        ''                                                                      Register the assembly
        _resourceManagers.Add(callingAssembly, New System.Resources.ResourceManager(resourcePath, callingAssembly))
    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Begin property:     IResourceManager.GetString
    ''' 
    ''' <summary>
    ''' Returns a string resource of the calling assembly
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Function GetString(ByVal name As String) As String Implements SolbeLia.Interfaces.Application.IResourceManager.GetString
        ''                                                                      Find the calling assembly
        Dim callingAssembly As Assembly = Assembly.GetCallingAssembly()

        ''                                                                      If it has been registered, use its resources.
        If _resourceManagers.ContainsKey(callingAssembly) Then Return _resourceManagers(callingAssembly).GetString(name, _currentCulture)

        ''                                                                      otherwise, return an empty string
        Return String.Empty
    End Function

    ''' ----------------------------------------------------------------------------
    ''' Begin function: IResourceManager.GetObject
    ''' 
    ''' <summary>
    ''' Returns an object resource of the calling assembly
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Function GetObject(ByVal name As String) As Object Implements SolbeLia.Interfaces.Application.IResourceManager.GetObject
        ''                                                                      Find the calling assembly
        Dim callingAssembly As Assembly = Assembly.GetCallingAssembly()

        ''                                                                      If it has been registered, use its resources.
        If _resourceManagers.ContainsKey(callingAssembly) Then Return _resourceManagers(callingAssembly).GetObject(name, _currentCulture)

        ''                                                                      otherwise, return nothing
        Return Nothing
    End Function

#End Region

#Region " PropertyChanged Event "

    ''' -------------------------------------------------------------------------
    ''' Begin Function:     OnPropertyChanged
    ''' ----------------------------------------------------------------------------
    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    ''' -------------------------------------------------------------------------
    ''' Begin Event:        PropertyChanged
    ''' ----------------------------------------------------------------------------
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements SolbeLia.Interfaces.Application.IResourceManager.PropertyChanged

#End Region

    ''' <summary>
    ''' Passed to every lookup; when Nothing, System.Resources.ResourceManager uses the thread's
    ''' CurrentUICulture.
    ''' </summary>
    Private _currentCulture As System.Globalization.CultureInfo
End Class
''' -----------------------------------------------------------------------------
''' End Class:          ResourceManager
''' ----------------------------------------------------------------------------- 
