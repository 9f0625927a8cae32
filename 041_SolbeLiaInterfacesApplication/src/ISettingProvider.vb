Imports System

''' <summary>
''' Defines the contract for objects providing mechanisms for storing and retrieving profile
''' user and application settings.
''' </summary>
Public Interface ISettingProvider

    ''' <summary>
    ''' Gets the value associated with the specified key.
    ''' </summary>
    ''' <param name="key">The key of the value to get.</param>
    ''' <returns>The value associated with the specified key.</returns>
    Function GetValue(Of T)(key As String) As T

    ''' <summary>
    ''' Sets the value associated with the specified key.
    ''' </summary>
    ''' <param name="key">The key of the value to set.</param>
    ''' <param name="value">The value to set.</param>
    Sub SetValue(Of T)(key As String, value As T)

End Interface
