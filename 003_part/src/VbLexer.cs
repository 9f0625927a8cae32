#define CODE_ANALYSIS

using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using QuaneniaSoftware.Text;
using QuaneniaSoftware.Text.Lexing;
using QuaneniaSoftware.Text.Lexing.Implementation;
using QuaneniaSoftware.Text.Languages.VB;
using QuaneniaSoftware.Text.RegularExpressions;

/// <summary>
/// Represents a lexer implementation for the VB language.
/// </summary>
internal class VbLexer : MergableLexerBase {

	private LexicalStateCollection lexicalStates;
	private Dictionary<string, int> keywordMap = new Dictionary<string, int>();  // Used by the identifier parsing to process keywords

	/// <summary>
	/// Initializes a new instance of the <see cref="VbLexer"/> class.
	/// </summary>
	public VbLexer() {
		// Initialize the lexer "key"
		this.KeyCore = "C3B0EF90-D800-4af2-AFEB-52BBF6257210";

		// Specify the ID provider for the states
		this.LexicalStateIdProviderCore = new VBLexicalStateId();

		// Specify the ID provider for the tokens
		this.TokenIdProviderCore = new VBTokenId();

		// Map the keywords
		int index;
		string keyword;
		for (index = 19; index < 33; index++)
			keywordMap.Add(TokenIdProviderCore.GetKey(index).ToLowerInvariant(), index);

		for (index = 35; index < 193; index++) {
			keyword = TokenIdProviderCore.GetKey(index).ToLowerInvariant();  // For faster lookups, store the keywords as lower case

			// Remove "Keyword" from the end or else most will not match (such as "KeywordAnd")
			if (keyword.EndsWith("keyword", StringComparison.OrdinalIgnoreCase)) // For faster lookups, compare with ordinal and case insensitive
				keyword = keyword.Substring(0, keyword.Length - 7);

			keywordMap.Add(keyword, index);
		}

		lexicalStates = new LexicalStateCollection(this);

		// Create default lexical state
		ProgrammaticLexicalState lexicalStateDefault = new ProgrammaticLexicalState(1, "E08E852F-C804-4e21-AF89-DE8633843A0F");
		this.GetLexicalStates().Add(lexicalStateDefault);
		this.DefaultLexicalStateCore = lexicalStateDefault;

		// Create documentation comment lexical state
		ProgrammaticLexicalState lexicalStateDocumentationComment = new ProgrammaticLexicalState(2, "E37C4EF8-5957-496e-AF6C-37EC9813FA5E");
		lexicalStateDocumentationComment.LexicalScopes.Add(new ProgrammaticLexicalScope(new ProgrammaticLexicalScopeMatch(documentationCommentStart), new ProgrammaticLexicalScopeMatch(documentationCommentEnd)));
		this.GetLexicalStates().Add(lexicalStateDocumentationComment);
		lexicalStateDefault.ChildLexicalStates.Add(lexicalStateDocumentationComment);

		// Create preprocessor directive lexical state
		ProgrammaticLexicalState lexicalStatePreprocessor = new ProgrammaticLexicalState(3, "CF0E87A4-D974-4144-844B-758595201571");
		lexicalStatePreprocessor.LexicalScopes.Add(new ProgrammaticLexicalScope(new ProgrammaticLexicalScopeMatch(preprocessorStart), new ProgrammaticLexicalScopeMatch(preprocessorEnd)));
		this.GetLexicalStates().Add(lexicalStatePreprocessor);
		lexicalStateDefault.ChildLexicalStates.Add(lexicalStatePreprocessor);
	}

	#region Helper Methods

	/// <summary>
	/// Skips an XML comment, a character data section or a declaration tag.
	/// </summary>
	/// <param name="reader">The reader to use.</param>
	private void skipXmlSpecialContent(ITextBufferReader reader) {
		reader.Read();
		if (matchPattern(reader, "", false)) {
			reader.Read();
			reader.Read();
			int dashCount = 0;
			while (!reader.IsAtEnd) {
				char ch = reader.Read();
				if (ch == '-')
					dashCount = Math.Min(2, dashCount + 1);
				else if (ch == '>' && dashCount == 2)
					return;
				else
					dashCount = 0;
			}
		}
		else if (matchPattern(reader, "", false)) {
			int bracketCount = 0;
			while (!reader.IsAtEnd) {
				char ch = reader.Read();
				if (ch == ']')
					bracketCount = Math.Min(2, bracketCount + 1);
				else if (ch == '>' && bracketCount == 2)
					return;
				else
					bracketCount = 0;
			}
		}
		else
			scanTag(reader);
	}

	/// <summary>
	/// Skips an embedded code block up to and including its closing <c>%&gt;</c>.
	/// </summary>
	/// <param name="reader">The reader to use.</param>
	private void skipEmbeddedBlock(ITextBufferReader reader) {
		reader.Read();
		bool percentFound = false;
		while (!reader.IsAtEnd) {
			char ch = reader.Read();
			if (ch == '%')
				percentFound = true;
			else if (ch == '>' && percentFound)
				return;
			else
				percentFound = false;
		}
	}

	/// <summary>
	/// Skips a processing instruction up to and including its closing <c>?&gt;</c>.
	/// </summary>
	/// <param name="reader">The reader to use.</param>
	/// <returns>A value indicating whether the instruction is an XML declaration.</returns>
	private bool skipProcessingInstruction(ITextBufferReader reader) {
		reader.Read();
		bool isDeclaration = matchPattern(reader, "", false);
		bool questionMarkFound = false;
		while (!reader.IsAtEnd) {
			char ch = reader.Read();
			if (ch == '?')
				questionMarkFound = true;
			else if (ch == '>' && questionMarkFound)
				break;
			else
				questionMarkFound = false;
		}
		return isDeclaration;
	}

	/// <summary>
	/// Scans to the end of a tag.
	/// </summary>
	/// <param name="reader">The reader to use.</param>
	/// <returns>A value indicating whether the tag is not self-closing.</returns>
	private bool scanTag(ITextBufferReader reader) {
		bool isOpenTag = true;
		while (!reader.IsAtEnd) {
			char ch = reader.Read();
			if (ch == '/')
				isOpenTag = !(reader.Peek() == '>');
			else if (ch == '>')
				return isOpenTag;
			else if (ch == '<' && matchPattern(reader, "", false))
				skipEmbeddedBlock(reader);
		}
		return isOpenTag;
	}

	/// <summary>
	/// Checks, case insensitive and without moving the reader, whether the specified string follows,
	/// optionally preceded by whitespace.
	/// </summary>
	/// <param name="reader">The reader to use.</param>
	/// <param name="str">The lower case string to match.</param>
	/// <param name="unused">Not used.</param>
	/// <returns>A value indicating whether the string was matched.</returns>
	private bool matchPattern(ITextBufferReader reader, string str, bool unused) {
		int offset = reader.Offset;
		bool returnValue = false;
		int index = 0;
		while (!reader.IsAtEnd) {
			char ch = char.ToLowerInvariant(reader.Read());
			if (ch == str[index]) {
				index++;
				while (index < str.Length && char.ToLowerInvariant(reader.Read()) == str[index])
					index++;
				returnValue = (index == str.Length);
				break;
			}
			if (!char.IsWhiteSpace(ch))
				break;
		}
		while (reader.Offset > offset)
			reader.ReadReverse();
		return returnValue;
	}

	/// <summary>
	/// Checks whether the text before the current <c>&lt;</c> allows an XML literal to start.
	/// </summary>
	/// <param name="reader">The reader to use for the check.</param>
	/// <param name="checkNextChar">Indicates whether the character after the <c>&lt;</c> must be checked.</param>
	/// <returns>A value indicating whether an XML literal may start.</returns>
	private bool canStartXmlLiteral(ITextBufferReader reader, bool checkNextChar) {
		if (checkNextChar) {
			char nextCh = reader.Peek();
			if (!char.IsLetter(nextCh) && "_MyWebServices._MySettings._MyApplication._MyWindows".IndexOf(nextCh) == -1)
				return false;
		}

		reader.Push();
		try {
			reader.ReadReverse();
			for (; ; ) {  // Read each previous character
				if (reader.IsAtStart)
					return false;
				char ch = reader.ReadReverse();

				if (ch == '\n') {
					// Allow a line continuation before the line break
					for (; ; ) {
						if (reader.IsAtStart)
							return false;
						char previousCh = reader.ReadReverse();
						if (previousCh == '\n')
							return false;
						if (!char.IsWhiteSpace(previousCh))
							return (previousCh == '_') && canStartXmlLiteral(reader, false);
					}
				}

				switch (ch) {
					case '&':
					case '*':
					case '+':
					case '-':
					case '.':
					case '/':
					case '<':
					case '=':
					case '\\':
					case '^':
						return true;
					case '(':
					case ',':
						reader.Pop();
						reader.Push();
						scanTag(reader);
						return !matchPattern(reader, "", true) && !matchPattern(reader, "", true)
							&& !matchPattern(reader, "", true) && !matchPattern(reader, "", true);
				}

				if (char.IsWhiteSpace(ch))
					continue;
				if (!char.IsLetter(ch))
					return false;

				// Get the preceding word and check whether it is a keyword
				int startOffset = reader.Offset;
				int endOffset = reader.Offset + 1;
				while (!reader.IsAtStart) {
					if (!char.IsLetter(reader.ReadReverse()))
						break;
					startOffset--;
				}
				string word = reader.GetSubstring(startOffset, endOffset - startOffset);
				int keywordId;
				if (!keywordMap.TryGetValue(word.ToLowerInvariant(), out keywordId))
					return false;
				if (keywordId <= 34 || keywordId >= 193)
					return false;
				return !(word.ToLowerInvariant() == "");
			}
		}
		finally {
			reader.Pop();
		}
	}

	#endregion

	#region Lexical Scope Matches

	/// <summary>
	/// Matches the end of a documentation comment.
	/// </summary>
	private MergableLexerResult documentationCommentEnd(ITextBufferReader reader, ILexicalScope lexicalScope) {
		if (reader.Peek() == '\n') {
			reader.Read();
			return new MergableLexerResult(MatchType.ExactMatch, new LexicalScopeTokenData(lexicalScope, 2));
		}
		return MergableLexerResult.NoMatch;
	}

	/// <summary>
	/// Matches the start of a documentation comment.
	/// </summary>
	private MergableLexerResult documentationCommentStart(ITextBufferReader reader, ILexicalScope lexicalScope) {
		if (reader.Peek() != '\'')
			return MergableLexerResult.NoMatch;
		reader.Read();
		if (reader.Peek() != '\'') {
			reader.ReadReverse();
			return MergableLexerResult.NoMatch;
		}
		reader.Read();
		if (reader.Peek() != '\'') {
			reader.ReadReverse();
			reader.ReadReverse();
			return MergableLexerResult.NoMatch;
		}
		reader.Read();
		return new MergableLexerResult(MatchType.ExactMatch, new LexicalScopeTokenData(lexicalScope, 5));
	}

	/// <summary>
	/// Matches the end of a preprocessor directive.
	/// </summary>
	private MergableLexerResult preprocessorEnd(ITextBufferReader reader, ILexicalScope lexicalScope) {
		if (reader.Peek() == '\n') {
			reader.Read();
			return new MergableLexerResult(MatchType.ExactMatch, new LexicalScopeTokenData(lexicalScope, 2));
		}
		return MergableLexerResult.NoMatch;
	}

	/// <summary>
	/// Matches the start of a preprocessor directive.
	/// </summary>
	private MergableLexerResult preprocessorStart(ITextBufferReader reader, ILexicalScope lexicalScope) {
		if (reader.Peek() != '#' || !reader.IsWhitespaceOnlyBeforeOnLine)
			return MergableLexerResult.NoMatch;

		reader.Read();
		int startOffset = reader.Offset;
		while (!reader.IsAtEnd && char.IsLetter(reader.Peek()))
			reader.Read();
		string directive = (reader.Offset != startOffset ? reader.GetSubstring(startOffset, reader.Offset - startOffset).ToLowerInvariant() : null);

		if (directive == "") {
			// Append the second word of the directive
			int wordOffset = reader.Offset;
			while (!reader.IsAtEnd && char.IsWhiteSpace(reader.Peek()) && reader.Peek() != '\n')
				reader.Read();
			while (!reader.IsAtEnd && char.IsLetter(reader.Peek()))
				reader.Read();
			string secondWord = (reader.Offset != wordOffset ? reader.GetSubstring(wordOffset, reader.Offset - wordOffset).ToLowerInvariant().Trim() : null);
			if (secondWord == null)
				reader.Offset = wordOffset;
			else
				directive = string.Concat(directive, "", secondWord);
		}

		int tokenId = -2;
		switch (directive) {
			case "directive0":
				tokenId = 236;
				break;
			case "directive1":
				tokenId = 239;
				break;
			case "directive2":
				tokenId = 238;
				break;
			case "directive3":
				tokenId = 242;
				break;
			case "directive4":
				tokenId = 240;
				break;
			case "directive5":
				tokenId = 244;
				break;
			case "directive6":
				tokenId = 245;
				break;
			case "directive7":
				tokenId = 241;
				break;
			case "directive8":
				tokenId = 237;
				break;
			case "directive9":
				tokenId = 243;
				break;
		}

		if (tokenId != -2)
			return new MergableLexerResult(MatchType.ExactMatch, new LexicalScopeTokenData(lexicalScope, tokenId));

		while (reader.Offset >= startOffset)
			reader.ReadReverse();
		return MergableLexerResult.NoMatch;
	}

	#endregion

	#region Token Parsing

	/// <summary>
	/// Parses a date literal.
	/// </summary>
	private int parseDateLiteral(ITextBufferReader reader) {
		reader.Read();
		while (!reader.IsAtEnd) {
			char ch = reader.Peek();
			if (ch == '\n')
				break;
			reader.Read();
			if (ch == '#')
				break;
		}
		return 14;
	}

	/// <summary>
	/// Parses an identifier or keyword.
	/// </summary>
	/// <param name="reader">The reader to use.</param>
	/// <param name="ch">The first character of the identifier, already read.</param>
	/// <param name="isBracketed">Indicates whether the identifier is enclosed in square brackets.</param>
	/// <param name="isCaseMismatch">Set to whether a keyword differs in case from its key.</param>
	/// <returns>The token ID.</returns>
	private int parseIdentifier(ITextBufferReader reader, char ch, bool isBracketed, ref bool isCaseMismatch) {
		bool canBeKeyword = true;
		int startOffset = reader.Offset - 1;

		// A member access after a dot is never a keyword
		reader.ReadReverse();
		while (!reader.IsAtStart) {
			char previousCh = reader.ReadReverse();
			if (previousCh == '.') {
				canBeKeyword = false;
				break;
			}
			if (previousCh != ' ' && previousCh != '\t')
				break;
		}
		reader.Offset = startOffset + 1;

		while (!reader.IsAtEnd) {
			char nextCh = reader.Read();
			if (char.IsLetterOrDigit(nextCh) || nextCh == '_')
				continue;
			if (nextCh > 255) {
				switch (char.GetUnicodeCategory(nextCh)) {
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

		if (isBracketed) {
			if (reader.Peek() == ']')
				reader.Read();
			return 17;
		}

		if (ch == '_' && startOffset == reader.Offset - 1)
			return 195;

		if ((ch == 'R' || ch == 'r') && reader.Offset - startOffset == 3
			&& reader.GetSubstring(startOffset, reader.Offset - startOffset).ToUpperInvariant() == "") {
			while (!reader.IsAtEnd && reader.Peek() != '\n')
				reader.Read();
			return 4;
		}

		if (!reader.IsAtEnd) {
			switch (reader.Peek()) {
				case '!':
				case '#':
				case '$':
				case '%':
				case '&':
				case '@':
					reader.Read();
					return 17;
			}
		}

		if (!canBeKeyword)
			return 17;
		if (!((ch >= 'A' && ch <= 'Z') || (ch >= 'a' && ch <= 'z')))
			return 17;

		string text = reader.GetSubstring(startOffset, reader.Offset - startOffset);
		int keywordId;
		if (!keywordMap.TryGetValue(text.ToLowerInvariant(), out keywordId))
			return 17;
		if (keywordId == 69)
			return 17;

		isCaseMismatch = (text != TokenIdProviderCore.GetKey(keywordId));
		return keywordId;
	}

	/// <summary>
	/// Parses a number.
	/// </summary>
	/// <param name="reader">The reader to use.</param>
	/// <param name="ch">The character that starts the number.</param>
	/// <param name="isHex">Indicates whether the number is hexadecimal.</param>
	/// <param name="isOctal">Indicates whether the number is octal.</param>
	/// <returns>The token ID.</returns>
	private int parseNumber(ITextBufferReader reader, char ch, bool isHex, bool isOctal) {
		int tokenId = 8;
		if (isHex) {
			tokenId = 9;
			while ((reader.Peek() >= '0' && reader.Peek() <= '9') || (reader.Peek() >= 'A' && reader.Peek() <= 'F') || (reader.Peek() >= 'a' && reader.Peek() <= 'f'))
				reader.Read();
		}
		else if (isOctal) {
			tokenId = 10;
			while (reader.Peek() >= '0' && reader.Peek() <= '7')
				reader.Read();
		}
		else {
			if (ch != '.') {
				while (char.IsNumber(reader.Peek()))
					reader.Read();
			}
			if (ch == '.' || reader.Peek() == '.') {
				tokenId = 11;
				if (ch != '.')
					reader.Read();
				if (char.IsNumber(reader.Peek())) {
					while (char.IsNumber(reader.Peek()))
						reader.Read();
				}
				else {
					reader.ReadReverse();
					tokenId = 8;
				}
			}
			if (char.ToLowerInvariant(reader.Peek()) == 'e') {
				tokenId = 11;
				reader.Read();
				if ("".IndexOf(reader.Peek()) != -1)
					reader.Read();
				while (char.IsNumber(reader.Peek()))
					reader.Read();
			}
			if ("".IndexOf(reader.Peek()) != -1) {
				tokenId = 11;
				reader.Read();
			}
		}

		switch (tokenId) {
			case 8:
			case 9:
			case 10: {
					char suffix = char.ToUpperInvariant(reader.Peek());
					if (suffix == '%' || suffix == '&' || suffix == 'I' || suffix == 'L' || suffix == 'S')
						reader.Read();
					else if (suffix == 'U') {
						reader.Read();
						char nextSuffix = char.ToUpperInvariant(reader.Peek());
						if (nextSuffix == 'I' || nextSuffix == 'L' || nextSuffix == 'S')
							reader.Read();
						else
							reader.ReadReverse();
					}
					char typeChar = char.ToUpperInvariant(reader.Peek());
					if (typeChar == '%' || typeChar == '&')
						reader.Read();
					else if ((typeChar == '!' || typeChar == '#' || typeChar == '@') && tokenId == 8)
						reader.Read();
					break;
				}
			case 11: {
					char typeChar = char.ToUpperInvariant(reader.Peek());
					if (typeChar == '!' || typeChar == '#' || typeChar == '@')
						reader.Read();
					break;
				}
		}
		return tokenId;
	}

	/// <summary>
	/// Parses a comment up to the end of the line.
	/// </summary>
	private int parseComment(ITextBufferReader reader) {
		while (!reader.IsAtEnd && reader.Peek() != '\n')
			reader.Read();
		return 3;
	}

	/// <summary>
	/// Parses a string or character literal.
	/// </summary>
	private int parseString(ITextBufferReader reader) {
		while (reader.Offset < reader.Length) {
			char ch = reader.Read();
			if (ch == '\n') {
				reader.ReadReverse();
				break;
			}
			if (ch == '"') {
				if (reader.Peek() == '"')
					reader.Read();
				else
					break;
			}
		}
		if (!reader.IsAtEnd && char.ToUpperInvariant(reader.Peek()) == 'C') {
			reader.Read();
			return 12;
		}
		return 13;
	}

	/// <summary>
	/// Parses an XML axis name.
	/// </summary>
	private int parseXmlAxisName(ITextBufferReader reader) {
		while (!reader.IsAtEnd) {
			char ch = reader.Read();
			if (ch == '>')
				return 16;
			if (ch == '_' || ch == '-' || ch == '.' || ch == ':' || char.IsLetterOrDigit(ch))
				continue;
			reader.ReadReverse();
			return 16;
		}
		return 16;
	}

	/// <summary>
	/// Parses an XML literal.
	/// </summary>
	private int parseXmlLiteral(ITextBufferReader reader) {
		bool isMemberAxis = false;
		bool hasDeclaration = false;

		reader.Push();
		try {
			reader.ReadReverse();
			while (!reader.IsAtStart) {
				char previousCh = reader.ReadReverse();
				if (previousCh == '.') {
					isMemberAxis = true;
					break;
				}
				if (previousCh == '\n' || !char.IsWhiteSpace(previousCh))
					break;
			}
		}
		finally {
			reader.Pop();
		}

		char nextCh = reader.Peek();
		if (nextCh == '!') {
			skipXmlSpecialContent(reader);
			return 15;
		}

		if (nextCh == '?') {
			if (!skipProcessingInstruction(reader))
				return 15;
			hasDeclaration = true;

			// Skip the prolog
			while (!reader.IsAtEnd) {
				char ch = reader.Read();
				if (ch != '<') {
					if (char.IsWhiteSpace(ch))
						continue;
					reader.ReadReverse();
					return 15;
				}
				char afterBracket = reader.Peek();
				if (afterBracket == '!' && matchPattern(reader, "", false)) {
					skipXmlSpecialContent(reader);
					continue;
				}
				if (afterBracket == '%') {
					skipEmbeddedBlock(reader);
					return 15;
				}
				if (afterBracket == '?') {
					skipProcessingInstruction(reader);
					continue;
				}
				if (char.IsLetter(reader.Peek()) || "".IndexOf(reader.Peek()) != -1)
					break;
				reader.ReadReverse();
				return 15;
			}
		}
		else
			isMemberAxis |= matchPattern(reader, "", false);

		// Scan the root element
		if (scanTag(reader) && !isMemberAxis) {
			int depth = 1;
			bool isClosed = false;
			while (!isClosed && !reader.IsAtEnd) {
				char ch = reader.Read();
				if (ch != '<')
					continue;
				char afterBracket = reader.Peek();
				if (afterBracket == '!')
					skipXmlSpecialContent(reader);
				else if (afterBracket == '%')
					skipEmbeddedBlock(reader);
				else if (afterBracket == '/') {
					if (--depth <= 0) {
						scanTag(reader);
						isClosed = true;
					}
				}
				else if (afterBracket == '?')
					skipProcessingInstruction(reader);
				else if (scanTag(reader))
					depth++;
			}
		}

		if (hasDeclaration) {
			// Include trailing comments and processing instructions of the document
			int endOffset = reader.Offset;
			while (!reader.IsAtEnd) {
				char ch = reader.Read();
				if (ch == '<') {
					char afterBracket = reader.Peek();
					if (afterBracket == '!') {
						if (!matchPattern(reader, "", false))
							break;
						skipXmlSpecialContent(reader);
						endOffset = reader.Offset;
					}
					else if (afterBracket == '?') {
						skipProcessingInstruction(reader);
						endOffset = reader.Offset;
					}
					else
						break;
				}
				else if (!char.IsWhiteSpace(ch))
					break;
			}
			while (reader.Offset > endOffset)
				reader.ReadReverse();
		}
		return 15;
	}

	#endregion

	/// <summary>
	/// Performs the lexical analysis of the next token.
	/// </summary>
	/// <param name="reader">The <see cref="ITextBufferReader"/> for the match.</param>
	/// <param name="lexicalState">The <see cref="ILexicalState"/> that is being matched.</param>
	/// <returns>
	/// A <see cref="MergableLexerResult"/> describing the next token;
	/// or <see cref="MergableLexerResult.NoMatch"/> if no token was matched.
	/// </returns>
	[SuppressMessage("Microsoft.Maintainability", "CA1505:AvoidUnmaintainableCode")]
	[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
	public override MergableLexerResult LexToken(ITextBufferReader reader, ILexicalState lexicalState) {
		int tokenId = -2;
		bool isCaseMismatch = false;
		char ch = reader.Read();

		switch (lexicalState.Id) {
			case 1:
				if (char.IsLetter(ch) || ch == '_') {
					reader.ReadReverse();
					if (reader.PeekReverse() == '@') {
						reader.Read();
						tokenId = parseXmlAxisName(reader);
					}
					else {
						reader.Read();
						tokenId = parseIdentifier(reader, ch, false, ref isCaseMismatch);
					}
				}
				else if (ch != '\n' && char.IsWhiteSpace(ch)) {
					while (reader.Peek() != '\n' && char.IsWhiteSpace(reader.Peek()))
						reader.Read();
					tokenId = 1;
				}
				else {
					switch (ch) {
						case '\n':
							tokenId = 2;
							break;
						case '!':
							tokenId = 206;
							break;
						case '"':
							tokenId = parseString(reader);
							break;
						case '#':
							if (char.IsNumber(reader.Peek()) || char.IsWhiteSpace(reader.Peek()))
								tokenId = parseDateLiteral(reader);
							break;
						case '&': {
								tokenId = 210;
								char nextCh = reader.Peek();
								if (nextCh == '=') {
									reader.Read();
									tokenId = 225;
								}
								else if (nextCh == 'H' || nextCh == 'h') {
									reader.Read();
									char digit = reader.Peek();
									if ((digit >= '0' && digit <= '9') || (digit >= 'A' && digit <= 'F') || (digit >= 'a' && digit <= 'f'))
										tokenId = parseNumber(reader, digit, true, false);
									else
										reader.ReadReverse();
								}
								else if (nextCh == 'O' || nextCh == 'o') {
									reader.Read();
									char digit = reader.Peek();
									if (digit >= '0' && digit <= '7')
										tokenId = parseNumber(reader, digit, false, true);
									else
										reader.ReadReverse();
								}
								break;
							}
						case '\'':
							tokenId = parseComment(reader);
							break;
						case '(':
							tokenId = 196;
							break;
						case ')':
							tokenId = 197;
							break;
						case '*':
							if (reader.Peek() == '=') {
								reader.Read();
								tokenId = 226;
							}
							else
								tokenId = 211;
							break;
						case '+':
							if (reader.Peek() == '=') {
								reader.Read();
								tokenId = 227;
							}
							else
								tokenId = 212;
							break;
						case ',':
							tokenId = 202;
							break;
						case '-':
							if (reader.Peek() == '=') {
								reader.Read();
								tokenId = 228;
							}
							else
								tokenId = 213;
							break;
						case '.': {
								tokenId = 203;
								char nextCh = reader.Peek();
								if (nextCh >= '0' && nextCh <= '9')
									tokenId = parseNumber(reader, ch, false, false);
								else if (nextCh == '.') {
									reader.Read();
									if (reader.Peek() == '.') {
										reader.Read();
										tokenId = 209;
									}
									else
										reader.ReadReverse();
								}
								else if (nextCh == '@') {
									reader.Read();
									tokenId = 208;
								}
								break;
							}
						case '/':
							if (reader.Peek() == '=') {
								reader.Read();
								tokenId = 229;
							}
							else
								tokenId = 214;
							break;
						case ':':
							if (reader.Peek() == '=') {
								reader.Read();
								tokenId = 205;
							}
							else
								tokenId = 204;
							break;
						case '<': {
								tokenId = 217;
								char nextCh = reader.Peek();
								if (nextCh == '<') {
									reader.Read();
									if (reader.Peek() == '=') {
										reader.Read();
										tokenId = 232;
									}
									else
										tokenId = 223;
								}
								else if (nextCh == '=') {
									reader.Read();
									tokenId = 220;
								}
								else if (nextCh == '>') {
									reader.Read();
									tokenId = 222;
								}
								else {
									reader.ReadReverse();
									if (reader.PeekReverse() == '@') {
										reader.Read();
										tokenId = parseXmlAxisName(reader);
									}
									else if (reader.Read() != '\0' && canStartXmlLiteral(reader, true))
										tokenId = parseXmlLiteral(reader);
								}
								break;
							}
						case '=':
							tokenId = 218;
							break;
						case '>': {
								tokenId = 219;
								char nextCh = reader.Peek();
								if (nextCh == '=') {
									reader.Read();
									tokenId = 221;
								}
								else if (nextCh == '>') {
									reader.Read();
									if (reader.Peek() == '=') {
										reader.Read();
										tokenId = 233;
									}
									else
										tokenId = 224;
								}
								break;
							}
						case '?':
							tokenId = 207;
							break;
						case '[':
							if (char.IsLetter(reader.Peek()) || reader.Peek() == '_')
								tokenId = parseIdentifier(reader, reader.Read(), true, ref isCaseMismatch);
							break;
						case '\\':
							if (reader.Peek() == '=') {
								reader.Read();
								tokenId = 230;
							}
							else
								tokenId = 215;
							break;
						case '^':
							if (reader.Peek() == '=') {
								reader.Read();
								tokenId = 231;
							}
							else
								tokenId = 216;
							break;
						case '{':
							tokenId = 198;
							break;
						case '}':
							tokenId = 199;
							break;
						default:
							if (ch >= '0' && ch <= '9')
								tokenId = parseNumber(reader, ch, false, false);
							break;
					}
				}
				break;
			case 2:
				if (ch != '\n') {
					if (ch == '<') {
						while (!reader.IsAtEnd && reader.Peek() != '\n') {
							if (reader.Read() == '>')
								break;
						}
						tokenId = 7;
					}
					else {
						while (!reader.IsAtEnd && reader.Peek() != '<' && reader.Peek() != '\n')
							reader.Read();
						tokenId = 6;
					}
				}
				break;
			case 3:
				if (ch != '\n') {
					if (ch == '\'')
						tokenId = parseComment(reader);
					else {
						while (!reader.IsAtEnd && reader.Peek() != '\n' && reader.Peek() != '\'')
							reader.Read();
						tokenId = 247;
					}
				}
				break;
		}

		if (tokenId == -2) {
			reader.ReadReverse();
			return MergableLexerResult.NoMatch;
		}
		return new MergableLexerResult(MatchType.ExactMatch, new LexicalStateTokenData(lexicalState, tokenId));
	}

	/// <summary>
	/// Returns the collection of lexical states of this lexer.
	/// </summary>
	/// <returns>The collection of lexical states.</returns>
	public ILexicalStateCollection GetLexicalStates() {
		return lexicalStates;
	}

}
