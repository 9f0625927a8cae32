' No code-behind logic; the class only carries two Theme attributes.
Imports SolbeLia.Interfaces.Application

<Theme("Light")>
<Theme("Dark")>
Public Class TransitionConditionView2

End Class
