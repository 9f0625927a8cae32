Partial Class Ribbon1
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New(ByVal container As Global.System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As Global.System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AutomateWorksTab = Me.Factory.CreateRibbonTab
        Me.GeneralGroup = Me.Factory.CreateRibbonGroup
        Me.AddSolidWorksSheetButton = Me.Factory.CreateRibbonButton
        Me.LinkFromSWButton = Me.Factory.CreateRibbonButton
        Me.AddNewMenuButton = Me.Factory.CreateRibbonButton
        Me.NavigateGroup = Me.Factory.CreateRibbonGroup
        Me.GoToFirstPageButton = Me.Factory.CreateRibbonButton
        Me.GoToSWPageButton = Me.Factory.CreateRibbonButton
        Me.RunGroup = Me.Factory.CreateRibbonGroup
        Me.RunSelectedRowsButton = Me.Factory.CreateRibbonButton
        Me.RunButton = Me.Factory.CreateRibbonButton
        Me.SubmitJobButton = Me.Factory.CreateRibbonButton
        Me.WpfGroup = Me.Factory.CreateRibbonGroup
        Me.CopyDefaultControlButton = Me.Factory.CreateRibbonButton
        Me.CopyXamlExtensionButton = Me.Factory.CreateRibbonButton
        Me.CopyCellAddressButton = Me.Factory.CreateRibbonButton
        Me.HelpGroup = Me.Factory.CreateRibbonGroup
        Me.HelpButton = Me.Factory.CreateRibbonButton
        Me.AutomateWorksTab.SuspendLayout()
        Me.GeneralGroup.SuspendLayout()
        Me.NavigateGroup.SuspendLayout()
        Me.RunGroup.SuspendLayout()
        Me.WpfGroup.SuspendLayout()
        Me.HelpGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'AutomateWorksTab
        '
        Me.AutomateWorksTab.Groups.Add(Me.GeneralGroup)
        Me.AutomateWorksTab.Groups.Add(Me.NavigateGroup)
        Me.AutomateWorksTab.Groups.Add(Me.RunGroup)
        Me.AutomateWorksTab.Groups.Add(Me.WpfGroup)
        Me.AutomateWorksTab.Groups.Add(Me.HelpGroup)
        Me.AutomateWorksTab.Label = "AutomateWorks"
        Me.AutomateWorksTab.Name = "AutomateWorksTab"
        '
        'GeneralGroup
        '
        Me.GeneralGroup.Items.Add(Me.AddSolidWorksSheetButton)
        Me.GeneralGroup.Items.Add(Me.LinkFromSWButton)
        Me.GeneralGroup.Items.Add(Me.AddNewMenuButton)
        Me.GeneralGroup.Label = "General"
        Me.GeneralGroup.Name = "GeneralGroup"
        '
        'AddSolidWorksSheetButton
        '
        Me.AddSolidWorksSheetButton.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.AddSolidWorksSheetButton.Image = My.Resources.Resources.create_new_sw_page_32x32
        Me.AddSolidWorksSheetButton.Label = "Button1"
        Me.AddSolidWorksSheetButton.Name = "AddSolidWorksSheetButton"
        Me.AddSolidWorksSheetButton.ShowImage = True
        '
        'LinkFromSWButton
        '
        Me.LinkFromSWButton.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.LinkFromSWButton.Image = My.Resources.Resources.solidworks_link_32x32
        Me.LinkFromSWButton.Label = "Link from SolidWorks"
        Me.LinkFromSWButton.Name = "LinkFromSWButton"
        Me.LinkFromSWButton.ShowImage = True
        '
        'AddNewMenuButton
        '
        Me.AddNewMenuButton.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.AddNewMenuButton.Image = My.Resources.Resources.new_menu_32x32
        Me.AddNewMenuButton.Label = "Add New Menu"
        Me.AddNewMenuButton.Name = "AddNewMenuButton"
        Me.AddNewMenuButton.ShowImage = True
        '
        'NavigateGroup
        '
        Me.NavigateGroup.Items.Add(Me.GoToFirstPageButton)
        Me.NavigateGroup.Items.Add(Me.GoToSWPageButton)
        Me.NavigateGroup.Label = "Navigate"
        Me.NavigateGroup.Name = "NavigateGroup"
        '
        'GoToFirstPageButton
        '
        Me.GoToFirstPageButton.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.GoToFirstPageButton.Image = My.Resources.Resources.go_first_page_32x32
        Me.GoToFirstPageButton.Label = "Go to First Page"
        Me.GoToFirstPageButton.Name = "GoToFirstPageButton"
        Me.GoToFirstPageButton.ShowImage = True
        '
        'GoToSWPageButton
        '
        Me.GoToSWPageButton.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.GoToSWPageButton.Image = My.Resources.Resources.go_solidworks_32x32
        Me.GoToSWPageButton.Label = "Go to SolidWorks Page"
        Me.GoToSWPageButton.Name = "GoToSWPageButton"
        Me.GoToSWPageButton.ShowImage = True
        '
        'RunGroup
        '
        Me.RunGroup.Items.Add(Me.RunSelectedRowsButton)
        Me.RunGroup.Items.Add(Me.RunButton)
        Me.RunGroup.Items.Add(Me.SubmitJobButton)
        Me.RunGroup.Label = "Run"
        Me.RunGroup.Name = "RunGroup"
        '
        'RunSelectedRowsButton
        '
        Me.RunSelectedRowsButton.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.RunSelectedRowsButton.Image = My.Resources.Resources.run_sel_rows_32x32
        Me.RunSelectedRowsButton.Label = "Run Selected Rows"
        Me.RunSelectedRowsButton.Name = "RunSelectedRowsButton"
        Me.RunSelectedRowsButton.ShowImage = True
        '
        'RunButton
        '
        Me.RunButton.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.RunButton.Image = My.Resources.Resources.run_32x32
        Me.RunButton.Label = "Run"
        Me.RunButton.Name = "RunButton"
        Me.RunButton.ShowImage = True
        '
        'SubmitJobButton
        '
        Me.SubmitJobButton.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.SubmitJobButton.Image = My.Resources.Resources.submit_32x32
        Me.SubmitJobButton.Label = "Submit Job to Worker"
        Me.SubmitJobButton.Name = "SubmitJobButton"
        Me.SubmitJobButton.ShowImage = True
        '
        'WpfGroup
        '
        Me.WpfGroup.Items.Add(Me.CopyDefaultControlButton)
        Me.WpfGroup.Items.Add(Me.CopyXamlExtensionButton)
        Me.WpfGroup.Items.Add(Me.CopyCellAddressButton)
        Me.WpfGroup.Label = "Group1"
        Me.WpfGroup.Name = "WpfGroup"
        '
        'CopyDefaultControlButton
        '
        Me.CopyDefaultControlButton.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CopyDefaultControlButton.Image = My.Resources.Resources.copy_control_32x32
        Me.CopyDefaultControlButton.Label = "Button1"
        Me.CopyDefaultControlButton.Name = "CopyDefaultControlButton"
        Me.CopyDefaultControlButton.ShowImage = True
        '
        'CopyXamlExtensionButton
        '
        Me.CopyXamlExtensionButton.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CopyXamlExtensionButton.Image = My.Resources.Resources.copy_extension_32x32
        Me.CopyXamlExtensionButton.Label = "Button1"
        Me.CopyXamlExtensionButton.Name = "CopyXamlExtensionButton"
        Me.CopyXamlExtensionButton.ShowImage = True
        '
        'CopyCellAddressButton
        '
        Me.CopyCellAddressButton.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CopyCellAddressButton.Image = My.Resources.Resources.copy_address_32x32
        Me.CopyCellAddressButton.Label = "Button1"
        Me.CopyCellAddressButton.Name = "CopyCellAddressButton"
        Me.CopyCellAddressButton.ShowImage = True
        '
        'HelpGroup
        '
        Me.HelpGroup.Items.Add(Me.HelpButton)
        Me.HelpGroup.Label = "Help"
        Me.HelpGroup.Name = "HelpGroup"
        '
        'HelpButton
        '
        Me.HelpButton.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.HelpButton.Image = My.Resources.Resources.help_32x32
        Me.HelpButton.Label = "AutomateWorks Help"
        Me.HelpButton.Name = "HelpButton"
        Me.HelpButton.ShowImage = True
        '
        'Ribbon1
        '
        Me.Name = "Ribbon1"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.AutomateWorksTab)
        Me.AutomateWorksTab.ResumeLayout(False)
        Me.AutomateWorksTab.PerformLayout()
        Me.GeneralGroup.ResumeLayout(False)
        Me.GeneralGroup.PerformLayout()
        Me.NavigateGroup.ResumeLayout(False)
        Me.NavigateGroup.PerformLayout()
        Me.RunGroup.ResumeLayout(False)
        Me.RunGroup.PerformLayout()
        Me.WpfGroup.ResumeLayout(False)
        Me.WpfGroup.PerformLayout()
        Me.HelpGroup.ResumeLayout(False)
        Me.HelpGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents AutomateWorksTab As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents GeneralGroup As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents LinkFromSWButton As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents AddNewMenuButton As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents NavigateGroup As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents GoToFirstPageButton As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GoToSWPageButton As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents RunGroup As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents RunSelectedRowsButton As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents RunButton As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents HelpGroup As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents HelpButton As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents AddSolidWorksSheetButton As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents WpfGroup As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CopyXamlExtensionButton As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CopyCellAddressButton As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CopyDefaultControlButton As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents SubmitJobButton As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class
