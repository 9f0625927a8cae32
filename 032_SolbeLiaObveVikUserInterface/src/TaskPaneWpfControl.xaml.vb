' Code-behind for a task pane that shows product and build names and keeps a recent-profiles combo
' box in step with the active profile of a ResourceContainer. ProductName and BuildName can be
' read or written from any thread: off the dispatcher thread, each accessor re-runs itself through
' a synchronous Dispatcher.Invoke. Assigning ResourceContainer moves the ResourcesChanged
' subscription from the old container to the new one. The change handler, the combo's Loaded
' handler and its SelectionChanged handler each set SelectedValue to the active profile's
' FullPath. A pick made while the drop-down is open activates that profile instead.
#Region " Imports "

Imports System.ComponentModel

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Imports SolbeLia.ObveVik.Mode
Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.Library.Xml
Imports SolbeLia.Wpf

#End Region

Partial Public Class TaskPaneWpfControl

#Region " Public Properties "

    ''' <summary>
    ''' Default Nothing, so both names read as Nothing until set.
    ''' </summary>
    Public Shared ReadOnly ProductNameProperty As DependencyProperty = _
                           DependencyProperty.Register("ProductName", GetType(String), GetType(TaskPaneWpfControl), _
                                                       New FrameworkPropertyMetadata(Nothing))
    Public Property ProductName() As String
        Get
            Return Me.GetProductName
        End Get
        Set(ByVal Value As String)
            Me.SetProductName(Value)
        End Set
    End Property

    Private Function GetProductName() As String
        ' CheckAccess is True only on the thread that owns the dispatcher; elsewhere Invoke blocks
        ' the caller until this same method runs on the owner thread, where CheckAccess succeeds,
        ' so the recursion is one level deep.
        If Me.CheckAccess() Then
            Return CStr(GetValue(ProductNameProperty))
        Else
            Return CStr(Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetProductName)))
        End If
    End Function

    Private Sub SetProductName(ByVal Value As String)
        If Me.CheckAccess() Then
            SetValue(ProductNameProperty, Value)
        Else
            ' The value is passed as the Invoke argument so the re-entered SetProductName receives
            ' it on the owner thread; Invoke returns only after the set has run.
            Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetProductName), Value)
        End If
    End Sub

    Public Shared ReadOnly BuildNameProperty As DependencyProperty = _
                           DependencyProperty.Register("BuildName", GetType(String), GetType(TaskPaneWpfControl), _
                                                       New FrameworkPropertyMetadata(Nothing))
    Public Property BuildName() As String
        Get
            Return Me.GetBuildName
        End Get
        Set(ByVal Value As String)
            Me.SetBuildName(Value)
        End Set
    End Property

    Private Function GetBuildName() As String
        If Me.CheckAccess() Then
            Return CStr(GetValue(BuildNameProperty))
        Else
            Return CStr(Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetBuildName)))
        End If
    End Function

    Private Sub SetBuildName(ByVal Value As String)
        If Me.CheckAccess() Then
            SetValue(BuildNameProperty, Value)
        Else
            Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetBuildName), Value)
        End If
    End Sub

    Public Shared ReadOnly ResourceContainerProperty As DependencyProperty = _
                           DependencyProperty.Register("ResourceContainer", GetType(ResourceContainer), GetType(TaskPaneWpfControl), _
                                                       New FrameworkPropertyMetadata(Nothing))
    Public Property ResourceContainer() As ResourceContainer
        Get
            Return DirectCast(Me.GetValue(ResourceContainerProperty), ResourceContainer)

        End Get
        Set(ByVal value As ResourceContainer)
            ' The old container is still returned while the handler is removed, and after SetValue
            ' the getter returns the new one, so the handler moves across. Reversing the order
            ' would leave the old container subscribed. Bindings and XAML call SetValue directly
            ' and skip this setter.
            If Me.GetValue(ResourceContainerProperty) IsNot Nothing Then
                RemoveHandler ResourceContainer.ResourcesChanged, AddressOf Me.ResourcesChangedHandler
            End If
            Me.SetValue(ResourceContainerProperty, value)
            If value IsNot Nothing Then
                AddHandler ResourceContainer.ResourcesChanged, AddressOf Me.ResourcesChangedHandler
            End If
        End Set
    End Property

#End Region

#Region " Methods "

#Region " Methods to keep the recent profiles combo in sync "

    Private Sub ComboBox_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim combo As ComboBox = TryCast(sender, ComboBox)
        If combo IsNot Nothing AndAlso Me.ResourceContainer IsNot Nothing Then
            ' IsDropDownOpen separates a user's pick from programmatic changes: the SelectedValue
            ' assignments in this region happen with the drop-down closed, so they never activate
            ' a profile again. Any other selection made while closed is pushed back to the active
            ' profile's path.
            If combo.SelectedValue IsNot Nothing AndAlso combo.IsDropDownOpen Then
                Me.ResourceContainer.ActivateProfile(CStr(combo.SelectedValue))
            Else
                If Me.ResourceContainer.Profile IsNot Nothing Then
                    ' Setting SelectedValue raises SelectionChanged again, but that pass lands
                    ' here with the same path and changes nothing, so the loop stops. DirectCast
                    ' throws if Profile is not a VersionedXmlDocument.
                    combo.SelectedValue = DirectCast(Me.ResourceContainer.Profile, VersionedXmlDocument).FullPath
                End If
            End If
        End If
    End Sub

    Private Sub ResourcesChangedHandler(ByVal sender As Object, ByVal e As ResourceEventArgs)
        ' The sender is the container, not the combo, so the combo is looked up by the name
        ' RecentProfilesCombo.
        Dim combo As ComboBox = TryCast(ElementFinder.GetFrameworkElementByName(Me, "RecentProfilesCombo"), ComboBox)
        If combo IsNot Nothing AndAlso Me.ResourceContainer IsNot Nothing AndAlso Me.ResourceContainer.Profile IsNot Nothing Then
            combo.SelectedValue = DirectCast(Me.ResourceContainer.Profile, VersionedXmlDocument).FullPath
        End If
    End Sub

    Private Sub RecentProfilesCombo_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' DirectCast throws if sender is not a ComboBox.
        Dim combo As ComboBox = DirectCast(sender, ComboBox)
        If Me.ResourceContainer IsNot Nothing AndAlso Me.ResourceContainer.Profile IsNot Nothing Then
            combo.SelectedValue = DirectCast(Me.ResourceContainer.Profile, VersionedXmlDocument).FullPath
        End If
    End Sub

#End Region

    Private Sub Hyperlink_Click(ByVal sender As System.Object, _
                                ByVal e As System.Windows.RoutedEventArgs)
        ' The about window gets an activation provider and assembly info from the container; after
        ' it closes, CheckSecurity(False) runs whatever the dialog returned.
        Dim window As New AboutWindow
        window.Provider = Me.ResourceContainer.CreateActivationProvider
        window.AssemblyInfo = Me.ResourceContainer.AssemblyInfo
        Dim dialogResult As Boolean? = window.ShowDialog
        Me.ResourceContainer.CheckSecurity(False)
    End Sub

#End Region

End Class
