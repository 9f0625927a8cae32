' Empty view class tagged only with Light and Dark Theme attributes.
Imports SolbeLia.Interfaces.Application

<Theme("Light")>
<Theme("Dark")>
Public Class ExternalReferencesView2

End Class
