' Builds a menu of command-line variants for the presented section and copies to the clipboard a
' command line for ObveVikCommandLine.exe, located in the running assembly's folder. Variants
' whose value in GetCommandLineArgumentVariants is Nothing become direct items, and the rest
' become items with one child per listed sub-variant. Each item's localization path is its
' parent's path plus its variant name. On execute a child joins its parent's name and its own with
' a dot to request the argument pairs.
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Windows

''' <summary>
''' Builds its items once, in the constructor; it has no Update override.
''' </summary>
Public Class CopyCommandLineArgumentsContextMenu
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.ExportSection.CopyCommandLineArgumentsContextMenu")
        CreateChildren()
    End Sub

    Private Sub CreateChildren()
        Dim sections = SectionPresenter.Section.GetCommandLineArgumentVariants()
        ' Keys without sub-variants are copied to an array and then removed, so they are listed
        ' first and the second loop sees only keys with child lists.
        Dim sortedKeys = (From k In sections.Keys Where sections(k) Is Nothing).ToArray()
        For Each k In sortedKeys
            sections.Remove(k)
            Children.Add(New CopyCommandLineArgumentsContextMenuItem(Me, k))
        Next

        For Each k In sections.Keys
            Dim item = New CopyCommandLineArgumentsContextMenuItem(Me, k)
            Children.Add(item)
            For Each child In sections(k)
                item.Children.Add(New CopyCommandLineArgumentsContextMenuItem(item, child))
            Next
        Next
    End Sub

End Class


Public Class CopyCommandLineArgumentsContextMenuItem
    Inherits ProfileSectionContextMenuItem

    ''' <summary>
    ''' The variant's own name; a child's full variant name is formed only at execute time.
    ''' </summary>
    Private _variantName As String

    Public Sub New(parent As ProfileSectionContextMenuItem, variantName As String)
        MyBase.New(parent, $"{ parent.LocalizationPath }.{ variantName }")
        _variantName = variantName
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        Dim variantName = _variantName
        ' Example: child "B" under parent "A" requests "A.B", while a top-level item requests its
        ' own name alone.
        Dim parentVariant = TryCast(Parent, CopyCommandLineArgumentsContextMenuItem)
        If parentVariant IsNot Nothing Then
            variantName = $"{ parentVariant._variantName }.{ _variantName }"
        End If
        Dim oPath As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim exe = New FileInfo(Path.Combine(oPath, "ObveVikCommandLine.exe"))
        Dim arguments = SectionPresenter.Section.GetCommandLineArguments(variantName)
        ' Each pair becomes "name value", or just the name when the value is Nothing. For example,
        ' ("-p","x") and ("-v",Nothing) give "-p x -v".
        Dim argumentStrings = From t As (String, String) In arguments
                              Select If(t.Item2 Is Nothing,
                                        t.Item1,
                                        $"{ t.Item1 } { t.Item2 }")
        ' The executable path is put in quotes so that a folder containing spaces stays one
        ' argument.
        Clipboard.SetText($"""{ exe.FullName }"" { String.Join(" ", argumentStrings) }")
    End Sub

    Public Overrides ReadOnly Property IconResourceKey As Type
        Get
            Return GetType(CopyCommandLineArgumentsContextMenu)
        End Get
    End Property


End Class
