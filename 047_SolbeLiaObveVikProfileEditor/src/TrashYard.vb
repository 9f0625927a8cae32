' Declares a public class that has no fields, properties or methods.
Imports SolbeLia.NumberGenerator
Imports System.Windows
Imports SolbeLia.Wpf
Imports System.Data.Linq

Public Class TrashYard

End Class
