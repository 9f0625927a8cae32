' WPF application class whose Info returns a fresh AssemblyInfo for the executing assembly on each
' read.
Imports System.Resources

Class Application
	Inherits System.Windows.Application
	Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
		<Diagnostics.DebuggerHidden()>
		Get
			Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly)
		End Get
	End Property
End Class
