/*
 * Splits RTF text into tokens, one per nextToken call, read from the wrapped TextReader: group
 * start or end, control symbol, keyword with an optional signed parameter, text run, or EOF.
 * nextToken consumes the first character and dispatches on it. parseKeyword and parseText then use
 * Peek, so the character that ends a token stays in the reader for the next call.
 */
using System;
using System.IO;
using System.Text;

namespace Garviria.Ink.Converters.RtfParser
{

    class RtfLex {
  
        /// <summary>
        /// Matches the value TextReader.Read and Peek return at end of input.
        /// </summary>
        const int _EOF = -1;
        private TextReader rtf;
        public RtfLex(System.IO.StreamReader rtffile) {
            rtf = rtffile;
        }
        public RtfLex(StringReader rtftext) {
            rtf = rtftext;
        }
        /// <summary>
        /// CR, LF, tab and NUL characters are dropped only before a token. A text run can still
        /// contain them, because parseText stops only at a backslash, a brace or end of input. At
        /// end of input this returns an EOF token, and later calls keep returning EOF.
        /// </summary>
        public RtfToken nextToken() {
            int c;
            RtfToken token = new RtfToken();
        
            c = rtf.Read();
            while (c=='\r' || c == '\n' || c == '\t' || c == 0) {
                c = rtf.Read();
            }
        
            if (c == _EOF) {
                token.type = TOKEN_TYPE.EOF;
            }
            else {
                switch (c) {
                    case '{' :
                        token.type = TOKEN_TYPE.GROUP_START;
                        break;
                    case '}' :
                        token.type = TOKEN_TYPE.GROUP_END;
                        break;
                    // The backslash is already consumed, and parseKeyword decides between a
                    // control symbol and a keyword.
                    case '\\' :
                        parseKeyword(token);
                        break;
                    default :
                        token.type = TOKEN_TYPE.TEXT;
                        parseText(c, token);
                        break;
                }
            }
            return token;
        }
  
  
        /// <summary>
        /// A non-letter after the backslash makes a one-character control symbol, so \{ gives
        /// CONTROL with key "{". Otherwise the run of ASCII letters becomes the keyword, and an
        /// optional minus sign plus digits become param. One trailing space is swallowed as the
        /// delimiter. For example, "\fs24 " gives key "fs" and param 24, and "\li-360" gives param
        /// -360.
        /// </summary>
        private void parseKeyword(RtfToken token) {
            string _keyword="";
            string _parameter="";
            int c;
            int _num;
            Boolean _isNeg=false;
            c = rtf.Peek();
            if (!isLetter(c)) {
                rtf.Read();
                token.type = TOKEN_TYPE.CONTROL;
                token.key = ((char)c).ToString();
                // The two characters after \' are read as hexadecimal, so \'e9 gives param 233.
                if (token.key == "\'") {
                    //For RTF files produced by Ultra-Edit,
                    //we have to take the next two chars, too:
                    _parameter="";
                    _parameter+= (char)rtf.Read();
                    _parameter+= (char)rtf.Read();
                    token.hasParam = true;
                    token.param = Convert.ToInt32(_parameter,16);
                }
                return;
            }
    
            c = rtf.Peek();
            while (isLetter(c)) {
                rtf.Read();
                _keyword+=(char)c;
                c = rtf.Peek();
            }
            token.type = TOKEN_TYPE.KEYWORD;
            token.key = _keyword;
            if (isDigit(c) || c == '-') {
                token.hasParam = true;
                if (c == '-') {
                    _isNeg = true;
                    rtf.Read();
                }
                c = rtf.Peek();
                while (isDigit(c)) {
                    rtf.Read();
                    _parameter+=(char)c;
                    c = rtf.Peek();
                }
                _num = Convert.ToInt32(_parameter);
                if (_isNeg) {
                    _num = -_num;
                }
                token.param = _num;
            }
            // Only a single space is consumed, and any other delimiter is left for the next token.
            if (c == ' ') {
                rtf.Read();
            } 
        }
  
        /// <summary>
        /// car is the first character, which nextToken has already consumed. The rest are peeked
        /// first, so the closing backslash or brace is not lost.
        /// </summary>
        private void parseText(int car, RtfToken token) {
            int c = car;
            StringBuilder textComposition = new StringBuilder(((char)c).ToString());
            c = rtf.Peek();
            while (c != '\\' && c != '}' && c != '{' && c != _EOF) {
                rtf.Read();
                textComposition.Append((char)c);
                c = rtf.Peek();
            }
            token.key = textComposition.ToString();
        }
        private bool isLower(int c) {
            return (c >= 'a' && c <= 'z');
        }
        private bool isUpper(int c) {
            return (c >= 'A' && c <= 'Z');
        }
        private bool isLetter(int c) {
            return ( isUpper(c) || isLower(c) );
        }
        private bool isDigit(int c) {
            return (c >= '0' && c <= '9');
        }
        
        /// <summary>
        /// Maps a code to a replacement string through a fixed table, and any code without a case
        /// gives the empty string.
        /// </summary>
        private string translateAnsiCode(int cod) {
            string res="";
            switch (cod) {
                case 193: res="ֱ"; break; //Dos Hebrew Codepage 211 ANSI text character '​┴'
                case 201: res="ֹ"; break; //Dos Hebrew Codepage 211 ANSI text character '​╔'
                case 205: res="ֽ"; break; //Dos Hebrew Codepage 211 ANSI text character '​═'
                case 211: res="׃"; break; //Dos Hebrew Codepage 211 ANSI text character '​╙'
                case 218: res="\uF88E"; break; // '​╪'​
                case 225: res="ב"; break; // '​б'​
                case 233: res="י"; break; //  '​й'​
                case 209: res="ׁ"; break; // '​╤'​
                case 237: res="ם"; break; //  '​н'​
                case 243: res="ף"; break; // '​є'​
                case 250: res="ת"; break; // '​з'​
                case 241: res="ס"; break; //Dos Hebrew Codepage 211 ANSI text character '​с'​
            }
            return res;
        }
  
    }
}
