' The views (SolbeLia.Wpf.ProfileEditor.UserInterface) call the presenters' Friend members.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("SolbeLia.Wpf.ProfileEditor.UserInterface")>
