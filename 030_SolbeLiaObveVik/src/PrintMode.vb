Imports System.Windows
Imports SolbeLia.ObveVik.Controllers
Imports SolbeLia.ObveVik.Mode
Imports SolbeLia.ObveVik.Resources

''' <summary>
''' Subclasses DocumentManagerMode, so resources and profile XML come from the base; only the
''' UI, controller, name and description are replaced here.
''' </summary>
<ModeAttribute()>
Public Class PrintMode
    Inherits DocumentManagerMode


    ''' <summary>
    ''' Creates the mode's user interface.
    ''' </summary>
    ''' <param name="container">The <see cref="ResourceContainer"/> which contains the resources used by
    ''' this mode.</param>
    ''' <returns>The root of the user interface.</returns>
    ''' <remarks>This method is only called once by the <see cref="IApplication"/> instance, after which
    ''' it is cached.</remarks>
    Public Overrides Function CreateUserInterface(container As ResourceContainer) As UIElement

        ' Replaces the DocumentTree that DocumentManagerMode would create.
        Return New PrintTree

    End Function

    Public Overrides Function CreateController(container As ResourceContainer) As ResourceController

        ' Passes this mode's Id so the controller is created for this mode.
        Return New PrintController(container, Id)

    End Function

    ''' <summary>
    ''' Gets the name of the <see cref="Mode">action</see>.
    ''' </summary>
    ''' <value>The name.</value>
    ''' <remarks>This value is used as a display name.</remarks>
    Public Overrides ReadOnly Property Name As String
        Get

            ' Display name, also written into the Name attribute by DocumentManagerMode.ToXml.
            Return "Print"

        End Get
    End Property

    ''' <summary>
    ''' Gets the description of the <see cref="Mode">action</see>.
    ''' </summary>
    ''' <value>The name.</value>
    Public Overrides ReadOnly Property Description As String
        Get

            Return "Print documents"

        End Get
    End Property

End Class
