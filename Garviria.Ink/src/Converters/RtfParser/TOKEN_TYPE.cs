/*
 * Kinds of token the RTF parser's lexer can report.
 */
namespace Garviria.Ink.Converters.RtfParser {
  internal enum TOKEN_TYPE {
    NONE,
    KEYWORD,
    CONTROL,
    TEXT,
    EOF,
    GROUP_START,
    GROUP_END
  }
}
