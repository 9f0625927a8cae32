// Stands in for QuaneniaSoftware.Windows.Controls.SyntaxEditor.SyntaxEditor of QuaneniaSoftware's SyntaxEditor:
// a plain TextBox that holds the text; its one view hands back the selection, the caret and the lines the code works on.
using System;
using System.Windows.Controls;
using QuaneniaSoftware.Text;

namespace QuaneniaSoftware.Windows.Controls.SyntaxEditor
{
    public class SyntaxEditor : TextBox
    {
        public SyntaxEditor()
        {
            AcceptsReturn = true;
            AcceptsTab = true;
            ActiveView = new EditorView(this);
            Caret = new Caret(this);
        }

        public IEditorView ActiveView { get; }

        public Caret Caret { get; }

        internal string CurrentText => Text ?? string.Empty;

        /// <summary>Offset of the line break that ends the line starting at lineStart (the text's length on the last line).</summary>
        internal int GetLineEnd(int lineStart)
        {
            int end = CurrentText.IndexOfAny(new[] { '\r', '\n' }, Math.Min(lineStart, CurrentText.Length));
            return end < 0 ? CurrentText.Length : end;
        }

        /// <summary>Offset where the line begins; lines past the last one begin at the end of the text.</summary>
        internal int GetLineStart(int line)
        {
            string text = CurrentText;
            int offset = 0;
            for (int i = 0; i < line; i++)
            {
                int end = GetLineEnd(offset);
                if (end >= text.Length) return text.Length;
                offset = end + (text[end] == '\r' && end + 1 < text.Length && text[end + 1] == '\n' ? 2 : 1);
            }
            return offset;
        }

        internal int ToOffset(TextPosition position)
        {
            int start = GetLineStart(position.Line);
            return Math.Min(start + Math.Max(position.Character, 0), GetLineEnd(start));
        }

        internal TextPosition ToPosition(int offset)
        {
            int line = 0;
            int start = 0;
            for (;;)
            {
                int end = GetLineEnd(start);
                if (offset <= end || end >= CurrentText.Length)
                    return new TextPosition(line, Math.Max(Math.Min(offset, end) - start, 0));
                start = GetLineStart(++line);
            }
        }
    }

    public class Caret
    {
        private readonly SyntaxEditor _editor;

        internal Caret(SyntaxEditor editor)
        {
            _editor = editor;
        }

        public TextPosition Position
        {
            get { return _editor.ToPosition(_editor.CaretIndex); }
            set { _editor.CaretIndex = _editor.ToOffset(value); }
        }
    }
}
