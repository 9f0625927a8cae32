// Stands in for the view types of QuaneniaSoftware's SyntaxEditor (IEditorView, IEditorViewSelection and the view line):
// the SyntaxEditor stand-in's one view, which selects and indents in the editor's own text.
using System;
using QuaneniaSoftware.Text;

namespace QuaneniaSoftware.Windows.Controls.SyntaxEditor
{
    public interface IEditorView
    {
        SyntaxEditor SyntaxEditor { get; }

        IEditorViewSelection Selection { get; }

        /// <summary>The line that holds the caret.</summary>
        IEditorViewLine CurrentViewLine { get; }
    }

    public interface IEditorViewSelection
    {
        void SelectRange(TextPositionRange range);
    }

    public interface IEditorViewLine
    {
        /// <summary>The line above, or null on the first line.</summary>
        IEditorViewLine PreviousLine { get; }

        /// <summary>The line's indentation in tab stops; setting it rewrites the leading whitespace as that many tabs.</summary>
        int TabStopLevel { get; set; }

        int FirstNonWhitespaceCharacterIndex { get; }

        TextPosition CharacterIndexToPosition(int characterIndex);
    }

    internal class EditorView : IEditorView, IEditorViewSelection
    {
        private readonly SyntaxEditor _editor;

        internal EditorView(SyntaxEditor editor)
        {
            _editor = editor;
        }

        public SyntaxEditor SyntaxEditor => _editor;

        public IEditorViewSelection Selection => this;

        public IEditorViewLine CurrentViewLine => new EditorViewLine(_editor, _editor.Caret.Position.Line);

        public void SelectRange(TextPositionRange range)
        {
            int start = _editor.ToOffset(range.StartPosition);
            int end = _editor.ToOffset(range.EndPosition);
            _editor.Select(Math.Min(start, end), Math.Abs(end - start));
        }
    }

    internal class EditorViewLine : IEditorViewLine
    {
        private const int TabSize = 4;

        private readonly SyntaxEditor _editor;
        private readonly int _line;

        internal EditorViewLine(SyntaxEditor editor, int line)
        {
            _editor = editor;
            _line = line;
        }

        public IEditorViewLine PreviousLine => _line > 0 ? new EditorViewLine(_editor, _line - 1) : null;

        public int TabStopLevel
        {
            get
            {
                int width = 0;
                foreach (char c in LineText.Substring(0, FirstNonWhitespaceCharacterIndex))
                    width = c == '\t' ? (width / TabSize + 1) * TabSize : width + 1;
                return width / TabSize;
            }
            set
            {
                _editor.Select(_editor.GetLineStart(_line), FirstNonWhitespaceCharacterIndex);
                _editor.SelectedText = new string('\t', Math.Max(value, 0));
            }
        }

        public int FirstNonWhitespaceCharacterIndex
        {
            get
            {
                string text = LineText;
                int index = 0;
                while (index < text.Length && (text[index] == ' ' || text[index] == '\t')) index++;
                return index;
            }
        }

        public TextPosition CharacterIndexToPosition(int characterIndex) => new TextPosition(_line, characterIndex);

        private string LineText
        {
            get
            {
                int start = _editor.GetLineStart(_line);
                return _editor.CurrentText.Substring(start, _editor.GetLineEnd(start) - start);
            }
        }
    }
}
