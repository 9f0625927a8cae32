' Matches a selection when its full path begins with a configured directory, which may be written
' with environment variables. The rule depends on no parameters and is always static, and new
' elements start with an empty DirectoryName.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
Public Class DirectoryRule
  Inherits ClassificationSection.Rule

  Friend Sub New(ByVal classification As ClassificationSectionBase, ByVal e As XElement)
    MyBase.New(classification, e)
  End Sub

  Public Sub New(ByVal classifcation As ClassificationSectionBase)
    MyBase.New(classifcation)
  End Sub

  Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
    Get
      Return {}
    End Get
  End Property

  Public Property DirectoryName As String
    Get
      Return Me("DirectoryName", Element)
    End Get
    Set(ByVal value As String)
      Me("DirectoryName", Element) = value
    End Set
  End Property

  Public Overrides ReadOnly Property IsStatic As Boolean
    Get
      Return True
    End Get
  End Property

  Friend Overrides Function CreateElement() As System.Xml.Linq.XElement
    CreateElement = <cw:DirectoryNameRule NotOperator=<%= False.ToString(Globalization.CultureInfo.InvariantCulture) %>
                        DirectoryName=""></cw:DirectoryNameRule>
  End Function

  Public Overrides Function AppliesTo(selection As SolbeLia.Interfaces.Cad.ISelection) As Boolean
    Dim directory = Me.DirectoryName
    ' Only strings holding a percent sign are expanded; for example "%USERPROFILE%\Parts" becomes
    ' that variable's value followed by "\Parts".
    If directory.Contains("%") Then
      ' The expected path contains an environment variable - Resolve it.
      directory = Environment.ExpandEnvironmentVariables(directory)
    End If
    ' This is a plain prefix test that ignores case: "C:\Work" accepts "c:\work\a.prt" and also
    ' "C:\Workshop\b.prt", since no separator is required after the directory.
    Return (selection.FullPath.StartsWith(directory, StringComparison.CurrentCultureIgnoreCase))
  End Function

End Class
End Namespace
