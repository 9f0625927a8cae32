' Shows a mode section's icon as this control's Content, built by the shared IconFactory from
' ThemeName and from the ModeSection held in SectionName. The icon name is the section's ModeName
' when its Icon is 0, and otherwise the text of Icon. Loaded always rebuilds the content. A change
' to ThemeName or SectionName builds it only while Content is still empty, so a change made after
' the icon exists leaves it in place until the next Loaded.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Wpf.Icons
Imports SolbeLia.ObveVik
Imports System.Diagnostics
Imports SolbeLia.ObveVik.UserInterface

Public Class ModeSectionIcon
    Inherits ContentControl

#Region " Dependecy Properties "

    ''' <summary>
    ''' Backed by UserInterfaceTheme.ThemeNameProperty rather than a property of its own, which is
    ''' why OnPropertyChanged tests that property.
    ''' </summary>
    Public Overloads Property ThemeName As String
        Get
            Return CStr(Me.GetValue(UserInterfaceTheme.ThemeNameProperty))
        End Get
        Set(value As String)
            Me.SetValue(UserInterfaceTheme.ThemeNameProperty, value)
        End Set
    End Property

    Public Shared SectionNameProperty As DependencyProperty = DependencyProperty.Register("SectionName", GetType(Object), GetType(ModeSectionIcon))
    Public Property SectionName As Object
        Get
            Return Me.GetValue(SectionNameProperty)
        End Get
        Set(value As Object)
            Me.SetValue(SectionNameProperty, value)
        End Set
    End Property

#End Region

    Public Sub New()
        MyBase.New()

    End Sub

    Private Sub ModeIcon_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        If Me.SectionName IsNot Nothing Then
            ' SectionName is typed Object but must hold a ModeSection, because CType throws for
            ' anything else.
            Dim _section = CType(Me.SectionName, ModeSection)
            If (_section.Icon = 0) Then
                Me.Content = SolbeLia.Wpf.Icons.IconFactory.Instance.CreateIcon(ThemeName, _section.ModeName)
            Else
                Me.Content = SolbeLia.Wpf.Icons.IconFactory.Instance.CreateIcon(ThemeName, _section.Icon.ToString)
            End If
        End If

    End Sub

    Protected Overrides Sub OnPropertyChanged(e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If e.Property Is UserInterfaceTheme.ThemeNameProperty Or e.Property Is SectionNameProperty Then
            ' Checking for empty Content keeps any icon that already exists. Only the first change
            ' that finds a non-Nothing SectionName builds one here.
            If Content Is Nothing Then
                Trace.WriteLine("Theme changed to " & Me.ThemeName)
                If Me.SectionName IsNot Nothing Then
                    Dim _section = CType(Me.SectionName, ModeSection)
                    If (_section.Icon = 0) Then
                        Me.Content = SolbeLia.Wpf.Icons.IconFactory.Instance.CreateIcon(ThemeName, _section.ModeName)
                    Else
                        Me.Content = SolbeLia.Wpf.Icons.IconFactory.Instance.CreateIcon(ThemeName, _section.Icon.ToString)
                    End If
                End If
            End If
        End If
    End Sub

End Class
