<System.ComponentModel.RunInstaller(True)> Public Class ProjectInstaller
   Inherits System.Configuration.Install.Installer

   'Installer overrides dispose to clean up the component list.
   <System.Diagnostics.DebuggerNonUserCode()> _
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
   Private components As System.ComponentModel.IContainer

   'NOTE: The following procedure is required by the Component Designer
   'It can be modified using the Component Designer.
   'Do not modify it using the code editor.
   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      Me.ServiceProcessInstaller1 = New System.ServiceProcess.ServiceProcessInstaller()
      Me.ServiceInstaller1 = New System.ServiceProcess.ServiceInstaller()
      '
      'ServiceProcessInstaller1
      '
      Me.ServiceProcessInstaller1.Account = System.ServiceProcess.ServiceAccount.LocalSystem
      Me.ServiceProcessInstaller1.Password = Nothing
      Me.ServiceProcessInstaller1.Username = Nothing
      '
      'ServiceInstaller1
      '
      Me.ServiceInstaller1.ServiceName = "SolbeLia License Refresh Service"
      '
      'ProjectInstaller
      '
      Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ServiceProcessInstaller1, Me.ServiceInstaller1})

   End Sub

   Friend WithEvents ServiceProcessInstaller1 As System.ServiceProcess.ServiceProcessInstaller
   Friend WithEvents ServiceInstaller1 As System.ServiceProcess.ServiceInstaller


   Public Sub New()
      MyBase.New()

      'This call is required by the Component Designer.
      InitializeComponent()

   End Sub

   Default Public ReadOnly Property ContextParameter(ByVal key As String) As String
         Get
            If Context.Parameters.ContainsKey(key) Then
               Return Context.Parameters(key)
            End If
            Return String.Empty
         End Get
      End Property

End Class
