#define CODE_ANALYSIS

using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using QuaneniaSoftware.Text;
using QuaneniaSoftware.Text.Lexing;
using QuaneniaSoftware.Text.Lexing.Implementation;
using QuaneniaSoftware.Text.Languages.CSharp;
using QuaneniaSoftware.Text.RegularExpressions;

/// <summary>
/// An <see cref="ILexer"/> for the C# language.
/// </summary>
internal class CSharpLexer : MergableLexerBase
{
	private LexicalStateCollection lexicalStates;
	private Dictionary<string, Int32> keywordMap = new Dictionary<string, Int32>();

	/// <summary>
	/// Initializes a new instance of the <see cref="CSharpLexer"/> class.
	/// </summary>
	[SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase")]
	[SuppressMessage("Microsoft.Globalization", "CA1304:SpecifyCultureInfo", MessageId="System.String.ToLower")]
	public CSharpLexer()
	{
		this.KeyCore = "";
		this.LexicalStateIdProviderCore = new CSharpLexicalStateId();
		this.TokenIdProviderCore = new CSharpTokenId();

		// Populate the keyword map
		for (int tokenId = 16; tokenId < 30; tokenId++)
			keywordMap.Add(this.TokenIdProviderCore.GetKey(tokenId).ToLowerInvariant(), tokenId);
		for (int tokenId = 32; tokenId < 115; tokenId++)
			keywordMap.Add(this.TokenIdProviderCore.GetKey(tokenId).ToLowerInvariant(), tokenId);

		this.lexicalStates = new LexicalStateCollection(this);

		// Default state
		ProgrammaticLexicalState defaultState = new ProgrammaticLexicalState(1, "");
		this.LexicalStates.Add(defaultState);
		this.DefaultLexicalStateCore = defaultState;

		// Documentation comment state
		ProgrammaticLexicalState documentationCommentState = new ProgrammaticLexicalState(2, "");
		documentationCommentState.LexicalScopes.Add(new ProgrammaticLexicalScope(
			new ProgrammaticLexicalScopeMatch(MatchDocumentationCommentStart), new ProgrammaticLexicalScopeMatch(MatchDocumentationCommentEnd)));
		this.LexicalStates.Add(documentationCommentState);
		defaultState.ChildLexicalStates.Add(documentationCommentState);

		// Preprocessor directive state
		ProgrammaticLexicalState preprocessorState = new ProgrammaticLexicalState(3, "");
		preprocessorState.LexicalScopes.Add(new ProgrammaticLexicalScope(
			new ProgrammaticLexicalScopeMatch(MatchPreprocessorDirectiveStart), new ProgrammaticLexicalScopeMatch(MatchPreprocessorDirectiveEnd)));
		this.LexicalStates.Add(preprocessorState);
		defaultState.ChildLexicalStates.Add(preprocessorState);
	}

	/// <summary>
	/// Returns the word (or the single non-letter character) found by reading backwards from the current offset.
	/// The offset is restored afterwards.
	/// </summary>
	[SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic")]
	private string LexBackwards(ITextBufferReader reader)
	{
		int startOffset = reader.Offset;
		string tokenText = String.Empty;

		while ((reader.Offset > 0) && (tokenText.Length <= 10))
		{
			char ch = reader.ReadReverse();

			// Skip whitespace before the word, stop at whitespace before it
			if ((Char.IsWhiteSpace(ch)) && (ch != '\n'))
			{
				if (tokenText.Length > 0)
					break;
				continue;
			}

			// Read in letters
			if (Char.IsLetter(ch))
			{
				tokenText = ch + tokenText;
				continue;
			}

			if (tokenText.Length == 0)
				tokenText = ch.ToString();
			break;
		}

		// Restore offset
		while (reader.Offset < startOffset)
			reader.Read();

		return tokenText;
	}

	/// <summary>
	/// Returns a value indicating if the characters ahead, after any whitespace, match a string.
	/// The offset is restored afterwards.
	/// </summary>
	[SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic")]
	private bool MatchAheadToken(ITextBufferReader reader, string tokenText)
	{
		int startOffset = reader.Offset;
		bool success = false;

		while (!reader.IsAtEnd)
		{
			char ch = reader.Read();
			if (ch == tokenText[0])
			{
				// Read in token characters
				int n = 1;
				while ((n < tokenText.Length) && (reader.Read() == tokenText[n]))
					n++;

				// Match?
				if (n == tokenText.Length)
					success = true;
				break;
			}

			if (!Char.IsWhiteSpace(ch))
				break;
		}

		// Restore offset
		while (reader.Offset > startOffset)
			reader.ReadReverse();

		return success;
	}

	/// <summary>
	/// Performs lexical analysis to match the end of a documentation comment.
	/// </summary>
	private MergableLexerResult MatchDocumentationCommentEnd(ITextBufferReader reader, ILexicalScope lexicalScope)
	{
		if (reader.Peek() == '\n')
		{
			// Read the token
			reader.Read();

			// Match found
			return new MergableLexerResult(MatchType.ExactMatch, new LexicalScopeTokenData(lexicalScope, 2));
		}

		// No match found
		return MergableLexerResult.NoMatch;
	}

	/// <summary>
	/// Performs lexical analysis to match the start of a documentation comment.
	/// </summary>
	private MergableLexerResult MatchDocumentationCommentStart(ITextBufferReader reader, ILexicalScope lexicalScope)
	{
		if (reader.Peek() == '/')
		{
			reader.Read();
			if (reader.Peek() == '/')
			{
				reader.Read();
				if (reader.Peek() == '/')
				{
					// Read the token
					reader.Read();

					// Match found
					return new MergableLexerResult(MatchType.ExactMatch, new LexicalScopeTokenData(lexicalScope, 5));
				}
				reader.ReadReverse();
			}
			reader.ReadReverse();
		}

		// No match found
		return MergableLexerResult.NoMatch;
	}

	/// <summary>
	/// Performs lexical analysis to match the end of a preprocessor directive.
	/// </summary>
	private MergableLexerResult MatchPreprocessorDirectiveEnd(ITextBufferReader reader, ILexicalScope lexicalScope)
	{
		if (reader.Peek() == '\n')
		{
			// Read the token
			reader.Read();

			// Match found
			return new MergableLexerResult(MatchType.ExactMatch, new LexicalScopeTokenData(lexicalScope, 2));
		}

		// No match found
		return MergableLexerResult.NoMatch;
	}

	/// <summary>
	/// Performs lexical analysis to match the start of a preprocessor directive.
	/// </summary>
	private MergableLexerResult MatchPreprocessorDirectiveStart(ITextBufferReader reader, ILexicalScope lexicalScope)
	{
		if ((reader.Peek() != '#') || (!reader.IsWhitespaceOnlyBeforeOnLine))
			return MergableLexerResult.NoMatch;

		// Read the # and the directive name
		reader.Read();
		int startOffset = reader.Offset;
		while ((!reader.IsAtEnd) && (Char.IsLetter(reader.Peek())))
			reader.Read();

		int tokenId = -2;
		if (reader.Offset != startOffset)
		{
			string directive = reader.GetSubstring(startOffset, reader.Offset - startOffset);
			if (directive == "")
				tokenId = 169;
			else if (directive == "")
				tokenId = 167;
			else if (directive == "")
				tokenId = 166;
			else if (directive == "")
				tokenId = 168;
			else if (directive == "")
				tokenId = 175;
			else if (directive == "")
				tokenId = 172;
			else if (directive == "")
				tokenId = 165;
			else if (directive == "")
				tokenId = 173;
			else if (directive == "")
				tokenId = 176;
			else if (directive == "")
				tokenId = 174;
			else if (directive == "")
				tokenId = 170;
			else if (directive == "")
				tokenId = 171;
		}

		// Check for a match
		if (tokenId != -2)
			return new MergableLexerResult(MatchType.ExactMatch, new LexicalScopeTokenData(lexicalScope, tokenId));

		// Restore offset to the #
		while (reader.Offset >= startOffset)
			reader.ReadReverse();

		// No match found
		return MergableLexerResult.NoMatch;
	}

	/// <summary>
	/// Performs lexical analysis to match the rest of a character literal.
	/// </summary>
	private Int32 LexCharLiteralToken(ITextBufferReader reader)
	{
		while (reader.Offset < reader.Length)
		{
			char ch = reader.Read();
			if (ch == '\n')
			{
				// New line ends the literal
				reader.ReadReverse();
				break;
			}
			if (ch == '\'')
				break;

			// Skip escaped characters
			if ((ch == '\\') && (reader.Peek() != '\n'))
				reader.Read();
		}

		return 11;
	}

	/// <summary>
	/// Performs lexical analysis to match the word token.
	/// </summary>
	[SuppressMessage("Microsoft.Globalization", "CA1304:SpecifyCultureInfo", MessageId="System.Char.ToLower(System.Char)")]
	[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
	private Int32 LexWordToken(ITextBufferReader reader, char nameStartChar)
	{
		int startOffset = reader.Offset - 1;

		// Read in name characters
		while (!reader.IsAtEnd)
		{
			char ch = reader.Read();
			if ((Char.IsLetterOrDigit(ch)) || (ch == '_'))
				continue;

			if ((ch == '\\') && (Char.ToLowerInvariant(reader.Peek()) == 'u'))
			{
				// Unicode escape sequence
				int digitCount = (reader.Read() == 'U' ? 8 : 4);
				while ((digitCount > 0) && ("".IndexOf(reader.Peek()) != -1))
				{
					digitCount--;
					reader.Read();
				}
				continue;
			}

			if (ch > 255)
			{
				switch (Char.GetUnicodeCategory(ch))
				{
					case UnicodeCategory.NonSpacingMark:
					case UnicodeCategory.SpacingCombiningMark:
					case UnicodeCategory.LetterNumber:
					case UnicodeCategory.Format:
					case UnicodeCategory.ConnectorPunctuation:
						continue;
				}
			}

			reader.ReadReverse();
			break;
		}

		// Keywords start with a lowercase letter
		if ((nameStartChar < 'a') || (nameStartChar > 'z'))
			return 14;

		Int32 token;
		if (!keywordMap.TryGetValue(reader.GetSubstring(startOffset, reader.Offset - startOffset), out token))
			return 14;

		// Contextual keywords depend on the surrounding text
		switch (token)
		{
			case 33:
			case 87:
				if (!MatchAheadToken(reader, ""))
					return 14;
				reader.Push();
				try
				{
					reader.Offset = startOffset;
					string lastToken = LexBackwards(reader);
					if ((lastToken == "") || (lastToken == "") || (lastToken == "") || (lastToken == ""))
						return token;
					return 14;
				}
				finally
				{
					reader.Pop();
				}

			case 62:
			case 91:
				if ((!MatchAheadToken(reader, "")) && (!MatchAheadToken(reader, "")))
					return 14;
				reader.Push();
				try
				{
					reader.Offset = startOffset;
					string lastToken = LexBackwards(reader);
					if ((lastToken == "") ||
						(lastToken == "") ||
						(lastToken == "") ||
						(lastToken == "") ||
						(lastToken == "") ||
						(lastToken == "") ||
						(lastToken == "") ||
						(lastToken == ""))
						return token;
					return 14;
				}
				finally
				{
					reader.Pop();
				}

			case 114:
				if ((MatchAheadToken(reader, "")) || (MatchAheadToken(reader, "")))
					return token;
				return 14;

			default:
				return token;
		}
	}

	/// <summary>
	/// Performs lexical analysis to match the rest of a "multiline comment" token.
	/// </summary>
	private Int32 LexMultiLineCommentToken(ITextBufferReader reader)
	{
		// Absorb the *
		reader.Read();

		while (reader.Offset < reader.Length)
		{
			if (reader.Peek() == '*')
			{
				if (reader.Offset + 1 >= reader.Length)
				{
					reader.Read();
					break;
				}
				if (reader.Peek(2) == '/')
				{
					reader.Read();
					reader.Read();
					break;
				}
			}
			reader.Read();
		}

		return 4;
	}

	/// <summary>
	/// Performs lexical analysis to match the number token.
	/// </summary>
	[SuppressMessage("Microsoft.Globalization", "CA1304:SpecifyCultureInfo", MessageId="System.Char.ToLower(System.Char)")]
	private Int32 LexNumberToken(ITextBufferReader reader, char firstChar)
	{
		int tokenId = 8;

		if ((firstChar == '0') && (Char.ToLowerInvariant(reader.Peek()) == 'x'))
		{
			// Hexadecimal number
			reader.Read();
			while ("".IndexOf(reader.Peek()) != -1)
				reader.Read();
			tokenId = 9;
		}
		else
		{
			// Integer part
			if (firstChar != '.')
			{
				while (Char.IsNumber(reader.Peek()))
					reader.Read();
			}

			// Fraction part
			if ((firstChar == '.') || (reader.Peek() == '.'))
			{
				tokenId = 10;
				if (firstChar != '.')
					reader.Read();
				if (Char.IsNumber(reader.Peek()))
				{
					while (Char.IsNumber(reader.Peek()))
						reader.Read();
				}
				else
				{
					reader.ReadReverse();
					tokenId = 8;
				}
			}

			// Exponent part
			if (Char.ToLowerInvariant(reader.Peek()) == 'e')
			{
				tokenId = 10;
				reader.Read();
				if ("".IndexOf(reader.Peek()) != -1)
					reader.Read();
				while (Char.IsNumber(reader.Peek()))
					reader.Read();
			}

			// Real suffix
			if ("".IndexOf(reader.Peek()) != -1)
			{
				tokenId = 10;
				reader.Read();
			}
		}

		// Integer suffix
		if ((tokenId == 8) || (tokenId == 9))
		{
			if (Char.ToLowerInvariant(reader.Peek()) == 'u')
			{
				reader.Read();
				if (Char.ToLowerInvariant(reader.Peek()) == 'l')
					reader.Read();
			}
			else if (Char.ToLowerInvariant(reader.Peek()) == 'l')
			{
				reader.Read();
				if (Char.ToLowerInvariant(reader.Peek()) == 'u')
					reader.Read();
			}
		}

		return tokenId;
	}

	/// <summary>
	/// Performs lexical analysis to match the rest of a "single line comment" token.
	/// </summary>
	private Int32 LexSingleLineCommentToken(ITextBufferReader reader)
	{
		// Absorb the second /
		reader.Read();

		while (!reader.IsAtEnd)
		{
			if (reader.Peek() == '\n')
				break;

			reader.Read();
		}

		return 3;
	}

	/// <summary>
	/// Performs lexical analysis to match the rest of a string token.
	/// </summary>
	private Int32 LexStringToken(ITextBufferReader reader)
	{
		while (reader.Offset < reader.Length)
		{
			char ch = reader.Read();
			if (ch == '\n')
			{
				// New line not supported by normal strings
				reader.ReadReverse();
				break;
			}
			if (ch == '"')
				break;

			// Skip escaped characters
			if ((ch == '\\') && (reader.Peek() != '\n'))
				reader.Read();
		}

		return 12;
	}

	/// <summary>
	/// Performs lexical analysis to match the rest of a verbatim string token.
	/// </summary>
	private Int32 LexVerbatimStringToken(ITextBufferReader reader)
	{
		while (reader.Offset < reader.Length)
		{
			if (reader.Read() == '"')
			{
				// Double quote is an escape if next char is also
				if (reader.Peek() != '"')
					break;
				reader.Read();
			}
		}

		return 13;
	}

	/// <summary>
	/// Performs lexical analysis to match the next token.
	/// </summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1505:AvoidUnmaintainableCode")]
	[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
	public override MergableLexerResult MatchToken(ITextBufferReader reader, ILexicalState lexicalState)
	{
		Int32 token = -2;
		char ch = reader.Read();

		switch (lexicalState.Id)
		{
			case 1:
			{
				if ((Char.IsLetter(ch)) || (ch == '_'))
				{
					token = LexWordToken(reader, ch);
				}
				else if ((ch != '\n') && (Char.IsWhiteSpace(ch)))
				{
					// Whitespace up to the end of the line
					while ((reader.Peek() != '\n') && (Char.IsWhiteSpace(reader.Peek())))
						reader.Read();
					token = 1;
				}
				else
				{
					switch (ch)
					{
						case '\n':
							token = 2;
							break;

						case '!':
							if (reader.Peek() == '=')
							{
								reader.Read();
								token = 148;
							}
							else
								token = 136;
							break;

						case '"':
							token = LexStringToken(reader);
							break;

						case '%':
							if (reader.Peek() == '=')
							{
								reader.Read();
								token = 155;
							}
							else
								token = 132;
							break;

						case '&':
							switch (reader.Peek())
							{
								case '&':
									reader.Read();
									token = 144;
									break;
								case '=':
									reader.Read();
									token = 156;
									break;
								default:
									token = 133;
									break;
							}
							break;

						case '\'':
							token = LexCharLiteralToken(reader);
							break;

						case '(':
							token = 121;
							break;

						case ')':
							token = 122;
							break;

						case '*':
							if (reader.Peek() == '=')
							{
								reader.Read();
								token = 153;
							}
							else
								token = 130;
							break;

						case '+':
							switch (reader.Peek())
							{
								case '+':
									reader.Read();
									token = 142;
									break;
								case '=':
									reader.Read();
									token = 151;
									break;
								default:
									token = 128;
									break;
							}
							break;

						case ',':
							token = 124;
							break;

						case '-':
							switch (reader.Peek())
							{
								case '-':
									reader.Read();
									token = 143;
									break;
								case '=':
									reader.Read();
									token = 152;
									break;
								case '>':
									reader.Read();
									token = 160;
									break;
								default:
									token = 129;
									break;
							}
							break;

						case '.':
						{
							// A digit after the dot starts a number
							char next = reader.Peek();
							if ((next >= '0') && (next <= '9'))
								token = LexNumberToken(reader, ch);
							else
								token = 123;
							break;
						}

						case '/':
							switch (reader.Peek())
							{
								case '*':
									token = LexMultiLineCommentToken(reader);
									break;
								case '/':
									token = LexSingleLineCommentToken(reader);
									break;
								case '=':
									reader.Read();
									token = 154;
									break;
								default:
									token = 131;
									break;
							}
							break;

						case ':':
							if (reader.Peek() == ':')
							{
								reader.Read();
								token = 126;
							}
							else
								token = 125;
							break;

						case ';':
							token = 127;
							break;

						case '<':
							switch (reader.Peek())
							{
								case '<':
									reader.Read();
									if (reader.Peek() == '=')
									{
										reader.Read();
										token = 159;
									}
									else
										token = 146;
									break;
								case '=':
									reader.Read();
									token = 149;
									break;
								default:
									token = 139;
									break;
							}
							break;

						case '=':
							switch (reader.Peek())
							{
								case '=':
									reader.Read();
									token = 147;
									break;
								case '>':
									reader.Read();
									token = 162;
									break;
								default:
									token = 138;
									break;
							}
							break;

						case '>':
							if (reader.Peek() == '=')
							{
								reader.Read();
								token = 150;
							}
							else
								token = 140;
							break;

						case '?':
							if (reader.Peek() == '?')
							{
								reader.Read();
								token = 161;
							}
							else
								token = 141;
							break;

						case '@':
							if (reader.Peek() == '"')
							{
								// Verbatim string
								reader.Read();
								token = LexVerbatimStringToken(reader);
							}
							else if ((Char.IsLetter(reader.Peek())) || (reader.Peek() == '_'))
								token = LexWordToken(reader, ch);
							break;

						case '[':
							token = 119;
							break;

						case ']':
							token = 120;
							break;

						case '^':
							if (reader.Peek() == '=')
							{
								reader.Read();
								token = 158;
							}
							else
								token = 135;
							break;

						case '{':
							token = 117;
							break;

						case '|':
							switch (reader.Peek())
							{
								case '=':
									reader.Read();
									token = 157;
									break;
								case '|':
									reader.Read();
									token = 145;
									break;
								default:
									token = 134;
									break;
							}
							break;

						case '}':
							token = 118;
							break;

						case '~':
							token = 137;
							break;

						default:
							if ((ch >= '0') && (ch <= '9'))
								token = LexNumberToken(reader, ch);
							break;
					}
				}
				break;
			}

			case 2:
			{
				// Documentation comment
				if (ch != '\n')
				{
					if (ch == '<')
					{
						// Read through the tag
						while ((!reader.IsAtEnd) && (reader.Peek() != '\n'))
						{
							if (reader.Read() == '>')
								break;
						}
						token = 7;
					}
					else
					{
						// Read the text up to the next tag
						while ((!reader.IsAtEnd) && (reader.Peek() != '<') && (reader.Peek() != '\n'))
							reader.Read();
						token = 6;
					}
				}
				break;
			}

			case 3:
			{
				// Preprocessor directive text up to a single-line comment or the end of the line
				if ((ch == '/') && (reader.Peek() == '/'))
					token = LexSingleLineCommentToken(reader);
				else if (ch != '\n')
				{
					bool checkComment = (ch == '/');
					while (true)
					{
						if ((checkComment) && (!reader.IsAtEnd) && (reader.Peek() == '/') && (reader.PeekReverse() == '/'))
						{
							reader.ReadReverse();
							break;
						}
						if ((reader.IsAtEnd) || (reader.Peek() == '\n'))
							break;
						reader.Read();
						checkComment = true;
					}
					token = 178;
				}
				break;
			}
		}

		// Check for a match
		if (token != -2)
			return new MergableLexerResult(MatchType.ExactMatch, new LexicalStateTokenData(lexicalState, token));

		// No match found
		reader.ReadReverse();
		return MergableLexerResult.NoMatch;
	}

	/// <summary>
	/// Gets the lexical states.
	/// </summary>
	/// <value>The lexical states.</value>
	public ILexicalStateCollection LexicalStates
	{
		get
		{
			return lexicalStates;
		}
	}
}
