' Converts between an Expression and the first paragraph of a FlowDocument, in both directions.
' UpdateDocument renders text parts as runs, SeparatorParts as orange boxes holding an editable
' text box, and other parts as blue boxes showing their name; each box carries an
' ExpressionPartDataContext. UpdateCollection reads that paragraph back, turning runs into new
' TextParts and boxes into the parts their data contexts hold.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media

Public Class ExpressionViewHelper


    Public Shared Sub UpdateCollection(d As FlowDocument, col As Expression)
        If col Is Nothing Then Return
        ' The collection is cleared first, so a null document or a first block that is not a
        ' Paragraph leaves it empty.
        col.Clear()
        If d Is Nothing Then Return
        Dim paragraph = TryCast(d.Blocks.FirstOrDefault(), Paragraph)
        If paragraph Is Nothing Then Return
        For Each i In paragraph.Inlines
            Dim r = TryCast(i, Run)

            If r IsNot Nothing Then

                col.Add(New TextPart(r.Text))

            ElseIf i IsNot Nothing Then

                ' Inlines without an ExpressionPartDataContext contribute nothing.
                If i.DataContext Is Nothing OrElse Not TypeOf i.DataContext Is ExpressionPartDataContext Then Continue For

                Dim p = DirectCast(i.DataContext, ExpressionPartDataContext).Part
                ' Adds the part instance held by the box's data context, so parts survive a round
                ' trip as the same objects.
                col.Add(p)
            End If
        Next
    End Sub

    Public Shared Sub UpdateDocument(d As FlowDocument, source As Expression)
        If d Is Nothing Then Return
        Dim paragraph As Paragraph = TryCast(d.Blocks.FirstOrDefault(), Paragraph)
        ' A missing or non-paragraph first block gets a new paragraph appended.
        If paragraph Is Nothing Then
            paragraph = New Paragraph()
            d.Blocks.Add(paragraph)

        End If
        paragraph.Inlines.Clear()
        If source Is Nothing Then Return
        For Each p In source
            If TypeOf p Is TextPart Then
                Dim r = CreateTextPresentation(DirectCast(p, TextPart))
                ' A whitespace-only text part at the end is not rendered; for parts text "a", part
                ' x, text " ", the paragraph gets run "a" and a box for x.
                If Not (p Is source.Last And String.IsNullOrEmpty(r.Text.TrimEnd)) Then
                    paragraph.Inlines.Add(r)

                End If


            ElseIf TypeOf p Is SeparatorPart Then
                Dim r = CreateSeparatorPresentation(DirectCast(p, SeparatorPart))
                paragraph.Inlines.Add(r)
            Else
                Dim r = CreatePartPresentation(p)
                paragraph.Inlines.Add(r)
            End If
        Next


    End Sub

    Private Shared Function CreatePartPresentation(p As ExpressionPart) As InlineUIContainer

        Return CreateInlineForValuePart(New ExpressionPartDataContext(p), "Part.Name")

    End Function

    Private Shared Function CreateSeparatorPresentation(p As SeparatorPart) As InlineUIContainer

        Return CreateInlineForSeparatorPart(New ExpressionPartDataContext(p), "Part.Separator")

    End Function

    Public Shared Function CreateTextPresentation(p As TextPart) As Run
        Return New Run(p.Text)
    End Function


    Private Shared Function CreateInlineForSeparatorPart(dc As ExpressionPartDataContext, bindPath As String) As InlineUIContainer

        Dim presenter As New InlineUIContainer


        Dim v As New Border With {.IsEnabled = True, .MinWidth = 150, .Height = 22, .BorderThickness = New System.Windows.Thickness(1), .CornerRadius = New System.Windows.CornerRadius(5), .Background = Brushes.Orange, .ToolTip = "Separator"}
        Dim tb As New TextBox With {.Width = 80, .Height = 22, .IsReadOnly = False, .IsEnabled = True, .VerticalAlignment = VerticalAlignment.Center, .HorizontalAlignment = HorizontalAlignment.Center}
        ' TextBox.Text binds two-way by default, so editing the box targets Part.Separator on the
        ' data context.
        tb.SetBinding(TextBox.TextProperty, bindPath)
        v.Child = tb

        presenter.Child = v
        ' The DataContext makes the binding path resolve against the wrapper and lets
        ' UpdateCollection and the text box's selection code recover the part.
        presenter.DataContext = dc
        presenter.BaselineAlignment = BaselineAlignment.Center
        Return presenter
    End Function

    Private Shared Function CreateInlineForValuePart(dc As ExpressionPartDataContext, bindPath As String) As InlineUIContainer
        Dim presenter As New InlineUIContainer


        Dim v As New Border With {.MinWidth = 150, .Height = 22, .BorderThickness = New System.Windows.Thickness(1), .CornerRadius = New System.Windows.CornerRadius(5), .Background = Brushes.DodgerBlue, .ToolTip = "Variable " & dc.Part.Name}
        Dim tb As New TextBlock With {.Foreground = Brushes.WhiteSmoke, .VerticalAlignment = VerticalAlignment.Center, .HorizontalAlignment = HorizontalAlignment.Center}

        ' Read-only display of the part's name.
        tb.SetBinding(TextBlock.TextProperty, bindPath)
        v.Child = tb

        presenter.Child = v
        presenter.DataContext = dc
        presenter.BaselineAlignment = BaselineAlignment.Center
        Return presenter


    End Function


End Class
