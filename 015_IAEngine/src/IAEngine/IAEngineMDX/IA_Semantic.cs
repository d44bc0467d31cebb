/*
 * Builds an MDX string from nested clauses and lists, each of which collects its text in its own
 * _Parser. _clause_start and _list_start push the current parser on a stack and open a new one.
 * Emit calls write into whichever parser is innermost. _clause_end, _clause_pop and _list_end
 * close that parser and hand its text to the enclosing parser, or to the final MDX buffer when
 * there is no enclosing parser. Finished clauses can also be kept under a hash key for later
 * lookup, and text emitted inside quoted clauses has its single quotes doubled.
 */
using System;
using System.Collections;
using System.Text;
using System.Text.RegularExpressions;
using IAEngine.IAUserSession;
using IAEngine.IAEngineEnum;

namespace IAEngine.IAEngineMDX
{
    internal class IA_MDXBuild
    {
        /// <summary>
        /// Holds the enclosing parsers while a nested clause or list is open. The bottom entry is
        /// null, because the first _clause_start pushes the still-unset _parser, and popping that
        /// null sends finished text into _mdx instead of a parent.
        /// </summary>
        Stack                _stack;
        /// <summary>
        /// The innermost open clause or list, which every emit and list call writes into; a clause
        /// or list must be started before anything is emitted.
        /// </summary>
        _Parser              _parser;
        StringBuilder       _mdx;
        /// <summary>
        /// Finished clause text keyed by the hash name given to _clause_end, for later lookup by
        /// _clause_hash and MDX_clause.
        /// </summary>
        Hashtable           _clauses;
        /// <summary>
        /// Nesting count of quoted clauses; while it is above zero, text passed through _quote_ has
        /// its single quotes doubled, so start and end calls must pair up.
        /// </summary>
        int                 _quoted_clause_depth;

        internal IA_MDXBuild()
        {
            _MDX_init_();
        }

        internal void MDX_Semantic_Quote_Clause_start()
        {
            _quoted_clause_depth++;
        }

        internal void MDX_Semantic_Quote_Clause_end()
        {
            _quoted_clause_depth--;
        }


        /// <summary>
        /// Doubles quotes only inside a quoted clause, e.g. O'Brien becomes O''Brien at depth 1 and
        /// stays O'Brien at depth 0.
        /// </summary>
        internal string _quote_(string s)
        {
            if (_quoted_clause_depth <= 0)
            {
                return s;
            }
            return MDX_Semantic_Quote(s);
        }

        internal string MDX_Semantic_Quote(string aString)
        {
            return aString.Replace("'", "''");
        }


        internal string MDX_Semantic_Set(string aString)
        {
            return "{" + aString + "}";
        }

        /// <summary>
        /// Builds a pattern from the escaped delimiters; for [ and ] it is (\[.+\]), so any
        /// bracketed run anywhere in the text counts as already enclosed.
        /// </summary>
        internal string MDX_Semantic_Encl(string willBegin, string aString, string willEnd)
        {
            string escapeBegins = "\\" + willBegin;
            string escapeEnds = "\\" + willEnd;
            Regex encl = new Regex("(" + escapeBegins + ".+" + escapeEnds + ")");

            return MDX_Semantic_Encl(encl, willBegin, aString, willEnd);
        }

        /// <summary>
        /// Wraps the text only when the pattern finds no match: with [ and ], Sales becomes
        /// [Sales], while [Sales] or a[b] come back unchanged.
        /// </summary>
        internal string MDX_Semantic_Encl(Regex encl, string willBegin, string aString, string willEnd)
        {
            MatchCollection mc = encl.Matches(aString);
            if (mc.Count > 0)
            {
                return aString;
            }
            return willBegin + aString + willEnd;
        }

        internal static string MDX_NameForm(string aString)
        {
            // Make sure that the name is not already enclosed in brackets
            MatchCollection mc = ((Regex)IAEngineMDXGenerator._IAEnclBrktRx).Matches(aString);

            if (mc.Count > 0)
            {
                return aString;
            }
            else
            {
                StringBuilder retValue = new StringBuilder("[");
                retValue.Append(aString);
                retValue.Append("]");
                return retValue.ToString();
            }
        }

        /// <summary>
        /// Joins the non-null parts with dots, skipping nulls so no empty segment or doubled dot
        /// appears. Each part is bracketed unless the shared bracket pattern already matches it; if
        /// no part matches, ("Time", null, "2004") gives [Time].[2004].
        /// </summary>
        internal string MDX_Semantic_NameForm(params string[] a)
        {
            StringBuilder sb = new StringBuilder();

            int i;
            for (i = 0; i < a.Length; i++)
            {
                if (a[i] != null)
                {
                    if (sb.Length > 0)
                    {
                        sb.Append(".");
                    }
                    sb.Append(MDX_Semantic_Encl((Regex)IAEngineMDXGenerator._IAEnclBrktRx, "[", a[i], "]"));

                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Leaves _parser null, which later marks the bottom of the stack; calling it again
        /// discards output and stored clauses but keeps the quote depth.
        /// </summary>
        internal void _MDX_init_()
        {
            _stack = new Stack();
            _mdx = new StringBuilder();
            _clauses = new Hashtable();
        }


        internal string _clause_hash(string ahash)
        {
            return (string)_clauses[ahash];
        }

        /// <summary>
        /// Finishes the innermost clause: the parser wraps its text with key and delimiters, the
        /// result is stored under ahash when one is given, and the enclosing parser becomes current
        /// and receives the text. With no enclosing parser, the text goes straight into the final
        /// MDX.
        /// </summary>
        internal void _clause_end(string ahash, bool isForce, bool onCondition)
        {
            string s = _parser.clause_end(isForce, onCondition);
            if (ahash != null)
            {
                _clauses[ahash] = s;
            }
            _parser = (_Parser)_stack.Pop();
            if (_parser != null)
            {
                _parser.emit_s(s);
            }
            else
            {
                _mdx.Append(s);
            }
        }

        /// <summary>
        /// Like _clause_end, but hands up the raw text without key, delimiters or
        /// trailing-separator removal, and stores nothing.
        /// </summary>
        internal void _clause_pop()
        {
            string s = _parser.clause_pop();
            _parser = (_Parser)_stack.Pop();
            if (_parser != null)
            {
                _parser.emit_s(s);
            }
            else
            {
                _mdx.Append(s);
            }
        }

        internal void _clause_end(bool isForce, bool onCondition)
        {
            _clause_end(null, isForce, onCondition);
        }
        internal void _clause_end(bool isForce)
        {
            _clause_end(null, isForce, true);
        }
        internal void _clause_end(string ahash, bool isForce)
        {
            _clause_end(ahash, isForce, true);
        }
        internal void _clause_end(string ahash)
        {
            _clause_end(ahash, false, true);
        }
        internal void _clause_end()
        {
            _clause_end(false);
        }
        /// <summary>
        /// Passes onCondition false, so an empty clause yields nothing and a non-empty one is
        /// handed up bare, without its key or delimiters.
        /// </summary>
        internal void _clause_abort()
        {
            _clause_end(false, false);
        }

        /// <summary>
        /// Pops clauses one at a time, each handing its raw text to its parent, until the clause
        /// whose key equals aKey has been popped too; that key must be on the stack for the
        /// recursion to stop.
        /// </summary>
        internal void _clause_pop(string aKey)
        {
            if (_parser.key == aKey)
            {
                _clause_pop();
                return;
            }
            else
            {
                _clause_pop();
                _clause_pop(aKey);
            }
        }

        internal bool _clause_start()
        {
            return _clause_start(null, null, null, null);
        }

        internal bool _clause_start(string aKey)
        {
            return _clause_start(aKey, null, null, null);
        }

        internal bool _clause_start(string aKey, string aList)
        {
            return _clause_start(aKey, null, null, aList);
        }

        internal bool _clause_start(string aKey, string anOpen, string aClose)
        {
            return _clause_start(aKey, anOpen, aClose, null);
        }
        
        /// <summary>
        /// Saves the current parser and opens a new one; always returns true.
        /// </summary>
        internal bool _clause_start(string aKey, string anOpen, string aClose, string aList)
        {
            _stack.Push(_parser);
            _parser = new _Parser(aKey, anOpen, aClose, aList);
            return true;
        }

        internal bool _clause_empty()
        {
            return _parser.clause_empty();
        }

        /// <summary>
        /// Opens a comma-separated list as a nested parser; _list_end must follow so that the
        /// stacked parent is restored.
        /// </summary>
        internal void _list_start()
        {
            _stack.Push(_parser);
            _parser = new _Parser(null, ",");
            _parser._list_start();
        }

        internal void _list_start(string aList)
        {
            _stack.Push(_parser);
            _parser = new _Parser(null, aList);
            _parser._list_start();
        }

        /// <summary>
        /// Strips the trailing separator from the list, appends the list text to the parent parser
        /// and makes the parent current again; unlike _clause_end, this needs a non-null parent.
        /// </summary>
        internal void _list_end()
        {
            _Parser p = (_Parser)_stack.Pop();
            p.emit_s(_parser._list_end());
            _parser = p;
        }

        internal void _list_item()
        {
            _parser._list_item();
        }

        /// <summary>
        /// A null item adds nothing, not even a separator.
        /// </summary>
        internal void _list_item(string anItem)
        {
            if (anItem != null)
                _parser._list_item(_quote_(anItem));
        }

        internal void _emit_string(string aString)
        {
            _parser.emit_s(_quote_(aString));
        }

        /// <summary>
        /// Wraps the text in single quotes without doubling any quotes inside it.
        /// </summary>
        internal void _emit_qstring(string aString)
        {
            _parser.emit_q(aString);
        }

        internal void _emit_int(int aInt)
        {
            _parser.emit_i(aInt);
        }

        internal string MDX_string()
        {
            return _mdx.ToString();
        }

        internal Hashtable MDX_clauses()
        {
            return _clauses;
        }

        internal string MDX_clause(string ahash)
        {
            if (_clauses == null)
            {
                return null;
            }
            return (string)_clauses[ahash];
        }

        internal void PrintMDX()
        {
            string sMDX = this.MDX_string();
            IADebug.WriteMDX(sMDX);
        }
    }

    /// <summary>
    /// Collects the text of one clause or list; a key, optional open and close strings and an
    /// optional separator decide how clause_end wraps that text.
    /// </summary>
    class _Parser
    {
        StringBuilder _s;

        string _key;
        string _onOpen;
        string _onClose;
        string _separator;

        internal _Parser(string aKey, string anOpen, string aClose, string aSeparator)
            : this(aKey)
        {
            _onOpen = anOpen;
            _onClose = aClose;
            _separator = aSeparator;
        }

        internal _Parser(string aKey, string anOpen, string aClose)
            : this(aKey)
        {
            _onOpen = anOpen;
            _onClose = aClose;
        }

        internal _Parser(string aKey, string aSeparator)
            : this(aKey)
        {
            _separator = aSeparator;
        }

        internal _Parser(string aKey)
            : this()
        {
            _key = aKey;
        }


        internal _Parser()
        {
            _s = new StringBuilder();
        }

        internal string key
        {
            get
            {
                return _key;
            }
        }

        internal void clause_start()
        {}

        /// <summary>
        /// Returns an empty string for an empty clause unless it is forced. Otherwise a set
        /// separator first trims the trailing one; then, with onCondition, the open string and then
        /// " key " are put in front and the close string at the end. Key WHERE, open (, close ) and
        /// text a,b, with separator , give " WHERE (a,b)"; a null key leaves just two spaces.
        /// </summary>
        internal string clause_end(bool isForce, bool onCondition)
        {
            if (_s.Length > 0 || isForce)
            {
                if (_separator != null)
                {
                    _list_end();
                }

                if (onCondition)
                {
                    if (_onOpen != null)
                    {
                        _s.Insert(0, _onOpen);
                    }

                    _s.Insert(0, " " + _key + " ");

                    if (_onClose != null)
                    {
                        _s.Append(_onClose);
                    }
                }
                return _s.ToString();
            }
            return "";
        }

        internal string clause_pop()
        {
            if (_s.Length > 0)
            {
                return _s.ToString();
            }
            return "";
        }

        internal bool clause_empty()
        {
            return _s.Length == 0;
        }

        internal void emit_s(string s)
        {
            _s.Append(s);
        }

        internal void emit_q(string s)
        {
            _s.Append("'" + s + "'");
        }

        internal void emit_i(int anInt)
        {
            _s.Append(anInt);
        }

        /// <summary>
        /// Defaults the separator to a comma when none was given.
        /// </summary>
        internal void _list_start()
        {
            if (_separator == null)
            {
                _separator = ",";
            }
        }

        /// <summary>
        /// Each item is written with a separator after it, so one separator's length is cut from
        /// the end: a,b, becomes a,b. Empty text is left as it is.
        /// </summary>
        internal string _list_end()
        {
            if (_s.Length > 0)
            {
                _s.Length -= _separator.Length;
            }
            return _s.ToString();
        }

        /// <summary>
        /// Appends only a separator, so text emitted before it with emit_s becomes the item it
        /// closes.
        /// </summary>
        internal void _list_item()
        {
            _s.Append(_separator);
        }

        internal void _list_item(string anItem)
        {
            _s.Append(anItem);
            _s.Append(_separator);
        }

        internal string s()
        {
            return _s.ToString();
        }

    }
}
