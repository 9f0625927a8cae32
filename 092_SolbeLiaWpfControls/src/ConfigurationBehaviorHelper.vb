' Inherits EnumHelper for ConfigurationBehavior and adds no members.
Imports System.Windows.Markup
Imports SolbeLia.Interfaces

Public Class ConfigurationBehaviorHelper
    Inherits EnumHelper(Of ConfigurationBehavior)
End Class
