' Declares no members; only the two Theme attributes are attached here.
Imports SolbeLia.Interfaces.Application

<Theme("Light")>
<Theme("Dark")>
Public Class FeatureSettingsEditor2

End Class
