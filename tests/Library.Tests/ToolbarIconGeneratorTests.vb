Imports System.Drawing
Imports System.IO
Imports SolbeLia.Library
Imports Xunit

Public Class ToolbarIconGeneratorTests

    Private Shared Function WriteIcon(folder As String, name As String, width As Integer, height As Integer, color As Color) As IconDefinition
        Dim path = System.IO.Path.Combine(folder, name)
        Using bmp As New Bitmap(width, height)
            Using g = Graphics.FromImage(bmp)
                g.Clear(color)
            End Using
            bmp.Save(path, Imaging.ImageFormat.Png)
        End Using
        Return New IconDefinition With {.OriginalFileName = name, .Path = path}
    End Function

    <Fact>
    Public Sub BuildsStripOfIconsSideBySide()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        Dim icons As New IconSet()
        icons.Icons.Add(WriteIcon(folder, "red.png", 16, 16, Color.Red))
        icons.Icons.Add(WriteIcon(folder, "blue.png", 24, 16, Color.Blue))

        Dim strip As String
        Using generator As New ToolbarIconGenerator()
            strip = generator.CreateToolbarImage(icons)
            Using img As New Bitmap(strip)
                Assert.Equal(40, img.Width)
                Assert.Equal(16, img.Height)
                Assert.Equal(Color.Red.ToArgb(), img.GetPixel(8, 8).ToArgb())
                Assert.Equal(Color.Blue.ToArgb(), img.GetPixel(30, 8).ToArgb())
            End Using
        End Using
        Assert.False(File.Exists(strip))
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub IconsOfDifferentHeightAreRefused()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        Dim icons As New IconSet()
        icons.Icons.Add(WriteIcon(folder, "a.png", 16, 16, Color.Red))
        icons.Icons.Add(WriteIcon(folder, "b.png", 16, 24, Color.Blue))

        Using generator As New ToolbarIconGenerator()
            Dim ex = Assert.Throws(Of ToolbarIconGeneratorException)(Function() generator.CreateToolbarImage(icons))
            Assert.Contains("b.png", ex.Message)
        End Using
        Directory.Delete(folder, True)
    End Sub

End Class
