Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection

''' <summary>
''' Changing CurrentCulture affects later lookups, and PropertyChanged lets bound views refresh.
''' RegisterCallingAssembly uses the assembly that makes the call. It must be called from the
''' assembly that owns the resources, not through a helper in another assembly.
''' </summary>
Public Interface IResourceManager
    Inherits INotifyPropertyChanged

    ''' <summary>
    ''' Gets or sets the culture used to look up resources.
    ''' </summary>
    Property CurrentCulture As CultureInfo

    ''' <summary>
    ''' Registers the resources of an assembly.
    ''' </summary>
    ''' <param name="assembly">The assembly containing the resources.</param>
    ''' <param name="resourcePath">The path to the resources.</param>
    Sub RegisterAssembly(assembly As Assembly, resourcePath As String)

    ''' <summary>
    ''' Registers the resources of the calling assembly.
    ''' </summary>
    ''' <param name="resourcePath">The path to the resources.</param>
    Sub RegisterCallingAssembly(resourcePath As String)

    ''' <summary>
    ''' Gets a resource object by name.
    ''' </summary>
    Function GetObject(name As String) As Object

    ''' <summary>
    ''' Gets a resource string by name.
    ''' </summary>
    Function GetString(name As String) As String

End Interface
