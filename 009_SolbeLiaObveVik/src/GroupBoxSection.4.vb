' Describes a group box of controls on a tab, identified by its header text. When older profile
' data is loaded, its Variable children become variable input sections named after the header
' before the base parsing runs. ToString builds a path-like label from the nearest user-interface
' ancestor and the header, for use where a readable location is needed.
Namespace SolbeLia.ObveVik
''' <summary>
''' A class that represents a grouping of controls on a tab
''' </summary>
Public Class GroupBoxSection
    Inherits UserInterfaceElementSection

    Public Sub New(ByVal parent As TabSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal parent As UserInterfaceSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Reports the group box as user-defined rather than built-in.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the header text for the group
    ''' </summary>    
    <IsEditableProperty()>
    Public Property Header() As String
        Get
            Return Me.Property("Header").Value
        End Get
        Set(ByVal value As String)
            Me.Property("Header").Value = value
        End Set
    End Property

    ''' <summary>
    ''' The display name is the header text itself.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return Me.Header
        End Get
    End Property

    ''' <summary>
    ''' Each new group box element gets the cw prefix declaration and its own Guid Id.
    ''' </summary>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Dim root As XElement = <GroupBox <%= New XAttribute(XNamespace.Xmlns + "cw", ProfileSection.rootNameSpace.NamespaceName) %>
                                   Id=<%= Guid.NewGuid.ToString %>/>
        Return root
    End Function

    ''' <summary>
    ''' The group's own Variable children are converted first and the base parsing runs afterward.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        ' Each rootNameSpace Variable child becomes a VariableInputSection. The label is "{Header}
        ' Contents", so a header of "Options" gives "Options Contents".
        ParseLegacyData(Of VariableInputSection)(Me.Element.Elements(ProfileSection.rootNameSpace + "Variable"), _
                                String.Format("{0} Contents", Header), Nothing)
        MyBase.ParseLegacyData()
    End Sub


    ''' <summary>
    ''' Return a string that represents the current object    
    ''' </summary>    
    Public Overrides Function ToString() As String
        ' "?" stands in for the tab name when no user-interface ancestor is found.
        Dim tabName As String = "?"
        Dim nearestTab = Me.FindParent(Of UserInterfaceSection)()
        If nearestTab IsNot Nothing Then
            tabName = nearestTab.Name
        End If

        ' With a tab named "Main" and the header "Sizes", the result is "Main / GroupBox Sizes".
        Return (String.Format("{0} / GroupBox {1}", tabName, Me.Header))
    End Function


End Class
End Namespace
