Imports System.ComponentModel

Namespace SolbeLia.ObveVik
''' <summary>
''' A class that represents a command that can be run in response
''' to a profile call
''' </summary>
Public Class CommandSection
    Inherits UserDefinedProfileSection

    ''' <summary>
    ''' The parent parameter is typed as TableViewsSection.
    ''' </summary>
    Public Sub New(ByVal parent As TableViewsSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Gets the user-displayable name of the command
    ''' </summary>    
    Public Overrides ReadOnly Property DisplayName() As String
        Get
            ' The command is shown by its Header, so an unset Header gives no display text of its
            ' own.
            Return Me.Header
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the header text to show in the 
    ''' command's display
    ''' </summary>    
    <IsEditableProperty()> _
    Public Property Header() As String
        Get
            ' Header is stored as a plain string property and doubles as DisplayName.
            Return Me.Property("Header").Value
        End Get
        Set(ByVal value As String)
            Me.Property("Header").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the activity to run when the command
    ''' is invoked
    ''' </summary>   
    <DisplayName("Activity to run")> _
    <Category("Behavior")> _
    <IsActivityReference("OnCommand")> _
    Public Property Activity() As ActivitySection
        Get
            Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
        End Get
        Set(ByVal value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
        End Set
    End Property

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' Each new command gets a fresh GUID Id so it can be referenced on its own.
        Dim root As XElement = <Command <%= New XAttribute(XNamespace.Xmlns + "cw", ProfileSection.rootNameSpace.NamespaceName) %>
                                   Id=<%= Guid.NewGuid.ToString %>/>
        root.Name = ProfileSection.rootNameSpace + "Command"
        Return root
    End Function

End Class
End Namespace
