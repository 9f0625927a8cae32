' Builds the built-in features submenu by scanning a Features folder beside the assembly that
' defines ProfileSection. Each subfolder becomes a nested directory item, and each .cwfx file
' becomes an item that adds that feature. The constructors read the whole tree from disk each time
' a menu is created.
Imports System.IO
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.XmlSerialization
Imports SolbeLia.ProfileEditor.Modes

Public Class BuiltinFeaturesMenuItem
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.FeatureSection.AddBuiltinFeatureMenuItem")
        Me.CanExecute = True
        ResolveFeatures()
    End Sub

    Private Sub ResolveFeatures()
        ' The path is joined with a backslash. If the folder is missing, the menu has no children.
        Dim folder = String.Format("{0}\Features", IO.Path.GetDirectoryName(GetType(ProfileSection).Assembly.Location))
        Dim di = New IO.DirectoryInfo(folder)

        If di.Exists Then
            For Each d In di.GetDirectories
                Me.Children.Add(New BuiltinFeatureDirectoryMenuItem(Me, d))
            Next
        End If
    End Sub

End Class

Public Class BuiltinFeatureDirectoryMenuItem
    Inherits ProfileSectionContextMenuItem

    Private _directory As DirectoryInfo

    Friend Sub New(parent As ProfileSectionContextMenuItem, di As DirectoryInfo)
        MyBase.New(parent, String.Empty)
        Me.CanExecute = True
        _directory = di
        Me.Header = _directory.Name

        ResolveFeatures()
    End Sub

    Private Sub ResolveFeatures()
        If _directory.Exists Then
            ' Subfolders are listed before files, and the recursion follows the folder tree to any
            ' depth.
            For Each d In _directory.GetDirectories()
                Me.Children.Add(New BuiltinFeatureDirectoryMenuItem(Me, d))
            Next

            For Each f In _directory.GetFiles("*.cwfx")
                Me.Children.Add(New AddBuiltinFeatureMenuItem(Me, f))
            Next
        End If
    End Sub

End Class
