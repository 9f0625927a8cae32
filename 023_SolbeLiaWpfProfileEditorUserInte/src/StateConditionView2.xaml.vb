' Empty view class marked with Light and Dark Theme attributes.
Imports SolbeLia.Interfaces.Application

<Theme("Light")>
<Theme("Dark")>
Public Class StateConditionView2

End Class
