// Stands in for QuaneniaSoftware.Text.TextPosition and TextPositionRange of QuaneniaSoftware's SyntaxEditor:
// a zero-based line and character, and a range between two of them.
namespace QuaneniaSoftware.Text
{
    public struct TextPosition
    {
        public TextPosition(int line, int character)
        {
            Line = line;
            Character = character;
        }

        public int Line { get; }

        public int Character { get; }
    }

    public struct TextPositionRange
    {
        public TextPositionRange(int startLine, int startCharacter, int endLine, int endCharacter)
        {
            StartPosition = new TextPosition(startLine, startCharacter);
            EndPosition = new TextPosition(endLine, endCharacter);
        }

        public TextPosition StartPosition { get; }

        public TextPosition EndPosition { get; }
    }
}
