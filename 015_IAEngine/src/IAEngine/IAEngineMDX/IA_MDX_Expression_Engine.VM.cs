using System;
using System.Collections;
using System.Globalization;
using System.Text;
using IAEngine.IAEngineEnum;
using IAEngine.IAUserCommand;
using IAEngine.IAUserSession;

namespace IAEngine.IAEngineMDX
{
	/// <summary>
	/// The MDX calculation engine: the top parser stands for one member of a command's cell; a
	/// calculated member's expression is tokenized, compiled to a small register machine (PC, RA,
	/// RB, RI and a stack) and run against the session, each calculated member it names by a child
	/// parser. All parsers of one tree share one heap of values, which a caller may override
	/// (what-if) and reset.
	/// </summary>
	public partial class IA_MDX_Expression_Engine
	{
		/// <summary>
		/// Told before each instruction while single-stepping: a[0] the parser, a[1] the token,
		/// a[2] the token's position in the expression, a[3..6] PC, RA, RB and RI as text, a[7]
		/// the instruction.
		/// </summary>
		public delegate void Debug_Callback(object[] a);

		/// <summary>
		/// One compiled instruction; Tok is the token it belongs to.
		/// </summary>
		class Instruction
		{
			internal string Op;
			internal int Arg;
			internal Token Tok;
			internal Instruction(string op, int arg, Token tok) { Op = op; Arg = arg; Tok = tok; }
		}

		/// <summary>
		/// What a heap entry of a member, tuple or cube-evaluated term stands for: the members it
		/// sets in the cell's coordinate, or the MDX text the server evaluates.
		/// </summary>
		class Term
		{
			internal ArrayList Members = new ArrayList();
			internal string Text;
		}

		const string ValueMember = "[Measures].[IA_MDX_Value]";

		readonly IACommand _command;
		readonly IAMember _member;
		readonly IA_MDX_Expression_Engine _parent;
		readonly Heap _heap;
		readonly Hashtable _terms;
		readonly string _expression;
		readonly ArrayList _tokens = new ArrayList();
		readonly ArrayList _code = new ArrayList();
		Hashtable _context;
		Debug_Callback _debug;
		int _pc, _ri;
		object _ra, _rb;
		Stack _stack = new Stack();
		int _next;
		bool _running;

		/// <summary>
		/// The top parser of a member in the command's cell: one token, the member, whose value is
		/// read from the cube or, for a calculated member, worked out by a child parser.
		/// </summary>
		public IA_MDX_Expression_Engine(IACommand aCommand, IAMember aMember)
		{
			_command = aCommand;
			_member = aMember;
			_heap = new Heap();
			_terms = new Hashtable();
			_expression = aMember.UniqueName;
			Token t = new Token(TokenEnum.Token_Member, _expression, 0, _expression.Length - 1);
			t.Name = _expression;
			Term term = new Term();
			term.Members.Add(aMember);
			_tokens.Add(t);
			_code.Add(new Instruction("LD", _toHeap(t, term, aMember), t));
			_code.Add(new Instruction("RET", 0, t));
		}

		/// <summary>
		/// A child parser: the expression of a calculated member named in its parent's expression.
		/// </summary>
		IA_MDX_Expression_Engine(IA_MDX_Expression_Engine aParent, IAMember aMember, string anExpression)
		{
			_parent = aParent;
			_command = aParent._command;
			_member = aMember;
			_heap = aParent._heap;
			_terms = aParent._terms;
			_expression = _unquote(anExpression);
			_tokenize();
			try
			{
				_compile();
			}
			catch (IAException)
			{
				// What the machine does not know (sets, other syntax) the cube works out whole.
				_code.Clear();
				Token t = new Token(TokenEnum.Token_ID, _expression, 0, _expression.Length - 1);
				t.Name = _expression;
				Term term = new Term();
				term.Text = _expression;
				_code.Add(new Instruction("LD", _toHeap(t, term, null), t));
				_code.Add(new Instruction("RET", 0, t));
			}
		}

		#region properties

		public string Expression { get { return _expression; } }

		/// <summary>
		/// The text the parser runs, which its tokens' positions index: the member's unique name for
		/// a top parser, its expression for a child.
		/// </summary>
		public string NameKey { get { return _expression; } }

		public ArrayList TokenList { get { return _tokens; } }

		public IA_MDX_Expression_Engine Parent { get { return _parent; } }

		public bool IsTopParser { get { return _parent == null; } }

		public IA_MDX_Expression_Engine TopParent
		{
			get { return _parent == null ? this : _parent.TopParent; }
		}

		/// <summary>
		/// The token whose text covers a position of the expression, else null.
		/// </summary>
		public Token TokenAt(int aPos)
		{
			foreach (Token t in _tokens)
				if (t.IsAt(aPos))
					return t;
			return null;
		}

		/// <summary>
		/// The token whose shown value covers a position of the caller's value text, else null.
		/// </summary>
		public Token TokenValueAt(int aPos)
		{
			foreach (Token t in _tokens)
				if (t.IsValueAt(aPos))
					return t;
			return null;
		}

		public int FindHeapEntryOfToken(ArrayList aHeapList, Token t)
		{
			return t == null || t.iax == null || aHeapList == null ? -1 : aHeapList.IndexOf(t.iax);
		}

		/// <summary>
		/// The values read from the cube or worked out for a member, tuple or function, which a
		/// caller may override, in heap order; the same list for every parser of the tree.
		/// </summary>
		public ArrayList EditableHeapList()
		{
			ArrayList l = new ArrayList();
			foreach (HeapEntry e in _entries())
				if ((e.isa == TokenEnum.Token_Member || e.isa == TokenEnum.Token_ID) && e.DependentValue)
					l.Add(e);
			return l;
		}

		/// <summary>
		/// The numeric constants of the tree's expressions, in heap order.
		/// </summary>
		public ArrayList StaticHeapList()
		{
			ArrayList l = new ArrayList();
			foreach (HeapEntry e in _entries())
				if (e.isa == TokenEnum.Token_Number || e.isa == TokenEnum.Token_Integer)
					l.Add(e);
			return l;
		}

		ArrayList _entries()
		{
			ArrayList keys = new ArrayList(_heap.Keys);
			keys.Sort();
			ArrayList l = new ArrayList();
			foreach (object k in keys)
				l.Add(_heap.Lookup(k));
			return l;
		}

		#endregion

		#region running

		/// <summary>
		/// Runs the parser in the command's current cell (a child in the cell it last ran in) and
		/// returns its value; overridden values are used in place of those read.
		/// </summary>
		public object Execute()
		{
			return _run(_parent == null || _context == null ? _cellContext() : _context, _debug);
		}

		/// <summary>
		/// Runs like Execute, telling aCallback before each instruction of this parser and of the
		/// child parsers it runs.
		/// </summary>
		public object SingleStep(Debug_Callback aCallback)
		{
			_debug = aCallback;
			try
			{
				return Execute();
			}
			finally
			{
				_debug = null;
			}
		}

		/// <summary>
		/// Drops every overridden value of the tree and runs it again.
		/// </summary>
		public void ResetValues()
		{
			_heap.ResetValues();
			Execute();
		}

		object _run(Hashtable aContext, Debug_Callback aCallback)
		{
			Debug_Callback saved = _debug;
			_running = true;
			_context = aContext;
			_debug = aCallback;
			_stack = new Stack();
			_ra = _rb = null;
			_ri = 0;
			try
			{
				for (_pc = 0; _pc < _code.Count; )
				{
					Instruction i = (Instruction)_code[_pc];
					if (_debug != null)
						_debug(new object[] { this, i.Tok, i.Tok == null ? 0 : i.Tok.StartsAt, _pc.ToString(), _text(_ra), _text(_rb), _ri.ToString(), _describe(i) });
					_pc++;
					if (_step(i))
						break;
				}
				return _ra;
			}
			finally
			{
				_debug = saved;
				_running = false;
			}
		}

		/// <summary>
		/// Carries out one instruction; true at RET.
		/// </summary>
		bool _step(Instruction i)
		{
			switch (i.Op)
			{
				case "LD": _ri = i.Arg; _ra = _load(_heap.Lookup(i.Arg)); break;
				case "LDNULL": _ra = null; break;
				case "PUSH": _stack.Push(_ra); break;
				case "POP": _rb = _stack.Pop(); break;
				case "NEG": _ra = _ra == null ? null : (object)(-_num(_ra)); break;
				case "NOT": _ra = !_bool(_ra); break;
				case "ISNULL": _ra = _ra == null; break;
				case "JF": if (!_bool(_ra)) _pc = i.Arg; break;
				case "JMP": _pc = i.Arg; break;
				case "RET": return true;
				default: _ra = _binary(i.Op, _rb, _ra); break;
			}
			return false;
		}

		/// <summary>
		/// The value of a heap entry in this parser's cell: a constant as written; a member, tuple
		/// or function read from the cube (a calculated member worked out by its child parser) in
		/// the cell with the members it names put in. An override wins over the value read.
		/// </summary>
		object _load(HeapEntry e)
		{
			Term term = (Term)_terms[e.Address];
			if (term != null)
			{
				Hashtable cell = (Hashtable)_context.Clone();
				foreach (IAMember m in term.Members)
					cell[_key(m)] = m.UniqueName;
				IA_MDX_Expression_Engine child = e._parser;
				// A calculated member met again while it is worked out (a loop) is left to the cube.
				if (child != null && child._parent != null && !child._running)
					e.ObjectValue = child._run(cell, _debug);
				else
					e.ObjectValue = _fetch(term.Text, cell);
			}
			return e.SetObject;
		}

		static object _binary(string op, object a, object b)
		{
			switch (op)
			{
				case "EQ": return _compare(a, b) == 0;
				case "NE": return _compare(a, b) != 0;
				case "LT": return _compare(a, b) < 0;
				case "GT": return _compare(a, b) > 0;
				case "LE": return _compare(a, b) <= 0;
				case "GE": return _compare(a, b) >= 0;
				case "AND": return _bool(a) && _bool(b);
				case "OR": return _bool(a) || _bool(b);
				case "XOR": return _bool(a) ^ _bool(b);
			}
			// Empty values count as 0, and two empty values give an empty one.
			if (a == null && b == null)
				return null;
			double x = _num(a), y = _num(b);
			switch (op)
			{
				case "ADD": return x + y;
				case "SUB": return x - y;
				case "MUL": return x * y;
				case "DIV": return x / y;
				default: return Math.Pow(x, y);
			}
		}

		static int _compare(object a, object b)
		{
			if (a is string || b is string)
				return string.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.OrdinalIgnoreCase);
			return _num(a).CompareTo(_num(b));
		}

		static double _num(object v)
		{
			return v == null ? 0 : Convert.ToDouble(v, CultureInfo.InvariantCulture);
		}

		static bool _bool(object v)
		{
			return v is bool ? (bool)v : _num(v) != 0;
		}

		static string _text(object v)
		{
			return v == null ? "" : Convert.ToString(v, CultureInfo.InvariantCulture);
		}

		string _describe(Instruction i)
		{
			switch (i.Op)
			{
				case "LD": return "LD RA, " + _heap.LookupValueAsString(i.Arg);
				case "PUSH": return "PUSH RA";
				case "POP": return "POP RB";
				case "JF": case "JMP": return i.Op + " " + i.Arg;
				case "LDNULL": case "RET": return i.Op;
				default: return i.Op + " RA, RB";
			}
		}

		#endregion

		#region the cube

		/// <summary>
		/// The cell of the command: the first member of each selection on rows and columns and of
		/// each slicer selection in the query, by hierarchy.
		/// </summary>
		Hashtable _cellContext()
		{
			Hashtable cell = new Hashtable();
			foreach (IAAxisConstants a in new IAAxisConstants[] { IAAxisConstants.AXIS_FILTER, IAAxisConstants.AXIS_COLUMNS, IAAxisConstants.AXIS_ROWS })
			{
				IAAxis axis = _command.Axes[a];
				if (axis == null)
					continue;
				foreach (IADimSelection ds in axis.DimSelections)
				{
					if (a == IAAxisConstants.AXIS_FILTER && !ds.isInQuery)
						continue;
					IAMemberSet set = ds.MemberSet;
					if (set != null && set.Count > 0 && set[0] != null)
						cell[_key(set[0])] = set[0].UniqueName;
				}
			}
			return cell;
		}

		/// <summary>
		/// A coordinate holds one member a dimension (hierarchy names are not written alike by
		/// every loader).
		/// </summary>
		static string _key(IAMember m)
		{
			return m.DimensionName;
		}

		/// <summary>
		/// Reads one cell from the server: the cell's tuple, or with aText the value of that MDX
		/// expression in the cell (as a temporary measure). Null when the server refuses.
		/// </summary>
		object _fetch(string aText, Hashtable aCell)
		{
			ArrayList members = new ArrayList();
			string with = "";
			if (aText != null)
			{
				with = "WITH MEMBER " + ValueMember + " AS '" + aText.Replace("'", "''") + "' ";
				members.Add(ValueMember);
			}
			foreach (DictionaryEntry d in aCell)
			{
				string name = (string)d.Value;
				if (aText == null || !name.StartsWith("[Measures].", StringComparison.OrdinalIgnoreCase))
					members.Add(name);
			}
			string mdx = with + "SELECT {(" + string.Join(", ", (string[])members.ToArray(typeof(string))) + ")} ON 0 FROM "
				+ IA_MDXBuild.MDX_NameForm(_command.Session.Cube.Name);
			IABaseCommand c = new IABaseCommand(_command.baseSession);
			string error;
			if (!c.executeMDX(true, mdx, out error) || c.TheCellSet.Cells.Count == 0)
				return null;
			return c.TheCellSet.Cells[0].Value;
		}

		#endregion

		#region tokens and code

		static string _unquote(string s)
		{
			s = (s ?? "").Trim();
			if (s.Length > 1 && s[0] == '\'' && s[s.Length - 1] == '\'')
				s = s.Substring(1, s.Length - 2).Trim();
			return s;
		}

		/// <summary>
		/// Puts a member, tuple or function term on the shared heap (once per text) and gives a new
		/// entry its member and its parser: a child parser for a calculated member whose expression
		/// is not already being worked out above, else the top parser.
		/// </summary>
		int _toHeap(Token t, Term aTerm, IAMember aMember)
		{
			int ax = _heap.ToHeap(t, false);
			HeapEntry e = t.iax;
			if (!_terms.ContainsKey(ax))
			{
				_terms[ax] = aTerm;
				e.BaseMember = aMember;
				e._parser = TopParent;
				IACalcMember calc = aMember as IACalcMember ?? (aMember == null ? null : _command.Session.FindCalcMemberByName(aMember.UniqueName));
				if (calc != null && !_isWorkingOut(calc.UniqueName))
					e._parser = new IA_MDX_Expression_Engine(this, calc, calc.ExpressionString);
			}
			return ax;
		}

		bool _isWorkingOut(string aName)
		{
			for (IA_MDX_Expression_Engine p = this; p != null; p = p._parent)
				if (p._parent != null && string.Equals(p._member.UniqueName, aName, StringComparison.OrdinalIgnoreCase))
					return true;
			return false;
		}

		/// <summary>
		/// Splits the expression into tokens: member names, tuples of member names, functions and
		/// other names that the cube evaluates, numbers, strings, operators and punctuation.
		/// </summary>
		void _tokenize()
		{
			string s = _expression;
			int i = 0;
			while (i < s.Length)
			{
				char c = s[i];
				if (char.IsWhiteSpace(c)) { i++; continue; }
				int start = i;
				if (c == '[' || char.IsLetter(c) || c == '_')
				{
					bool plain = c == '[';
					string word = plain ? null : _word(s, ref i);
					if (plain)
						_bracket(s, ref i);
					string upper = word == null ? null : word.ToUpperInvariant();
					if (upper == "AND" || upper == "OR" || upper == "XOR")
						_add(TokenEnum.Token_LogicalOp, upper, start, i);
					else if (upper == "NOT")
						_add(TokenEnum.Token_NOT, upper, start, i);
					else if (upper == "IS")
						_add(TokenEnum.Token_IS, upper, start, i);
					else if (upper == "NULL")
						_add(TokenEnum.Token_NULL, upper, start, i);
					else if (upper == "IIF" && _peek(s, i) == '(')
						_add(TokenEnum.Token_IIF, word, start, i);
					else
					{
						// A name goes on through .[part], .&[key], .Word and .Function(...).
						if (word != null && _peek(s, i) == '(') { plain = false; _skipTo(s, ref i, '('); _balanced(s, ref i); }
						while (_peek(s, i) == '.')
						{
							_skipTo(s, ref i, '.');
							i++;
							while (i < s.Length && char.IsWhiteSpace(s[i])) i++;
							if (i < s.Length && s[i] == '&') i++;
							if (i < s.Length && s[i] == '[') _bracket(s, ref i);
							else { plain = false; _word(s, ref i); if (_peek(s, i) == '(') { _skipTo(s, ref i, '('); _balanced(s, ref i); } }
						}
						string text = s.Substring(start, i - start);
						if (plain)
							text = System.Text.RegularExpressions.Regex.Replace(text, @"\]\s*\.\s*", "].");
						_add(plain ? TokenEnum.Token_Member : TokenEnum.Token_ID, text, start, i);
					}
				}
				else if (char.IsDigit(c) || (c == '.' && i + 1 < s.Length && char.IsDigit(s[i + 1])))
				{
					while (i < s.Length && (char.IsDigit(s[i]) || s[i] == '.')) i++;
					if (i < s.Length && (s[i] == 'e' || s[i] == 'E'))
					{
						i++;
						if (i < s.Length && (s[i] == '+' || s[i] == '-')) i++;
						while (i < s.Length && char.IsDigit(s[i])) i++;
					}
					_add(TokenEnum.Token_Number, s.Substring(start, i - start), start, i);
				}
				else if (c == '"' || c == '\'')
				{
					i++;
					StringBuilder b = new StringBuilder();
					while (i < s.Length && (s[i] != c || (i + 1 < s.Length && s[i + 1] == c)))
					{
						if (s[i] == c) i++;
						b.Append(s[i++]);
					}
					i++;
					_add(TokenEnum.Token_String, b.ToString(), start, Math.Min(i, s.Length));
				}
				else if ((c == '<' || c == '>') && i + 1 < s.Length && (s[i + 1] == '=' || (c == '<' && s[i + 1] == '>')))
				{
					i += 2;
					_add(TokenEnum.Token_BoolOp, s.Substring(start, 2), start, i);
				}
				else
				{
					i++;
					TokenEnum k = c == '+' || c == '-' ? TokenEnum.Token_AddSubOp : c == '*' || c == '/' ? TokenEnum.Token_MulDivOp
						: c == '=' || c == '<' || c == '>' ? TokenEnum.Token_BoolOp : c == '^' ? TokenEnum.Token_Oper : c == '{' || c == '}' ? TokenEnum.Token_Set : TokenEnum.Token_Punct;
					_add(k, c.ToString(), start, i);
				}
			}
			_mergeTuples();
		}

		void _add(TokenEnum k, string v, int start, int end)
		{
			Token t = new Token(k, v, start, end - 1);
			t.Name = v;
			_tokens.Add(t);
		}

		static char _peek(string s, int i)
		{
			while (i < s.Length && char.IsWhiteSpace(s[i])) i++;
			return i < s.Length ? s[i] : '\0';
		}

		static void _skipTo(string s, ref int i, char c)
		{
			while (i < s.Length && s[i] != c) i++;
		}

		static string _word(string s, ref int i)
		{
			int start = i;
			while (i < s.Length && (char.IsLetterOrDigit(s[i]) || s[i] == '_')) i++;
			return s.Substring(start, i - start);
		}

		static void _bracket(string s, ref int i)
		{
			for (i++; i < s.Length; i++)
				if (s[i] == ']')
				{
					if (i + 1 < s.Length && s[i + 1] == ']') i++;
					else { i++; return; }
				}
		}

		static void _balanced(string s, ref int i)
		{
			int depth = 0;
			for (; i < s.Length; i++)
			{
				if (s[i] == '[') { _bracket(s, ref i); i--; continue; }
				if (s[i] == '(') depth++;
				else if (s[i] == ')' && --depth == 0) { i++; return; }
			}
		}

		/// <summary>
		/// (m1, m2, ...) of member names becomes one tuple token, whose value the cube gives.
		/// </summary>
		void _mergeTuples()
		{
			for (int x = 0; x < _tokens.Count; x++)
			{
				if (!_isPunct(x, "(")) continue;
				int y = x + 1, n = 0;
				while (y + 1 < _tokens.Count && ((Token)_tokens[y]).isa == TokenEnum.Token_Member && (_isPunct(y + 1, ",") || _isPunct(y + 1, ")")))
				{
					n++;
					y += 2;
					if (_isPunct(y - 1, ")")) break;
				}
				if (n < 2 || !_isPunct(y - 1, ")")) continue;
				Token open = (Token)_tokens[x], close = (Token)_tokens[y - 1];
				Token t = new Token(TokenEnum.Token_ID, _expression.Substring(open.StartsAt, close.EndsAt - open.StartsAt + 1), open.StartsAt, close.EndsAt);
				ArrayList names = new ArrayList();
				for (int z = x + 1; z < y; z += 2) names.Add(((Token)_tokens[z]).Value);
				t.Name = string.Join(", ", (string[])names.ToArray(typeof(string)));
				t.Tag = names;
				_tokens.RemoveRange(x, y - x);
				_tokens.Insert(x, t);
			}
		}

		bool _isPunct(int x, string v)
		{
			return x < _tokens.Count && ((Token)_tokens[x]).isa == TokenEnum.Token_Punct && ((Token)_tokens[x]).Value == v;
		}

		#region compiler: expr := or; or := and {OR|XOR and}; and := not {AND not}; not := NOT not | cmp;
		// cmp := add [op add | IS NULL]; add := mul {+|- mul}; mul := pow {*|/ pow}; pow := unary {^ unary};
		// unary := -unary | +unary | primary; primary := number | string | NULL | term | IIF(e, e, e) | (e)

		void _compile()
		{
			_next = 0;
			if (_tokens.Count == 0)
				_emit("LDNULL", 0, null);
			else
			{
				_or();
				if (_next < _tokens.Count)
					throw new IAException(new object[] { null, null, IAExceptionCodes.IA_TXT_EX_CMD, "IA_MDX_Expression_Engine", "Compile" },
						"Unexpected '" + ((Token)_tokens[_next]).Value + "' in " + _expression);
			}
			_emit("RET", 0, _tokens.Count == 0 ? null : (Token)_tokens[_tokens.Count - 1]);
		}

		Instruction _emit(string op, int arg, Token t)
		{
			Instruction i = new Instruction(op, arg, t);
			_code.Add(i);
			return i;
		}

		Token _peekToken() { return _next < _tokens.Count ? (Token)_tokens[_next] : null; }

		Token _accept(TokenEnum k, params string[] values)
		{
			Token t = _peekToken();
			if (t == null || t.isa != k) return null;
			if (values.Length > 0 && Array.IndexOf(values, t.Value.ToUpperInvariant()) < 0) return null;
			_next++;
			return t;
		}

		void _expect(string punct)
		{
			if (_accept(TokenEnum.Token_Punct, punct) == null)
				throw new IAException(new object[] { null, null, IAExceptionCodes.IA_TXT_EX_CMD, "IA_MDX_Expression_Engine", "Compile" },
					"'" + punct + "' expected in " + _expression);
		}

		void _binaryLevel(Action operand, TokenEnum k, params string[] ops)
		{
			operand();
			Token t;
			while ((t = _accept(k, ops)) != null)
			{
				_emit("PUSH", 0, t);
				operand();
				_emit("POP", 0, t);
				_emit(_opName(t.Value.ToUpperInvariant()), 0, t);
			}
		}

		static string _opName(string v)
		{
			switch (v)
			{
				case "+": return "ADD";
				case "-": return "SUB";
				case "*": return "MUL";
				case "/": return "DIV";
				case "^": return "POW";
				case "=": return "EQ";
				case "<>": return "NE";
				case "<": return "LT";
				case ">": return "GT";
				case "<=": return "LE";
				case ">=": return "GE";
				default: return v;
			}
		}

		void _or() { _binaryLevel(_and, TokenEnum.Token_LogicalOp, "OR", "XOR"); }

		void _and() { _binaryLevel(_not, TokenEnum.Token_LogicalOp, "AND"); }

		void _not()
		{
			Token t = _accept(TokenEnum.Token_NOT);
			if (t == null) { _cmp(); return; }
			_not();
			_emit("NOT", 0, t);
		}

		void _cmp()
		{
			_binaryLevel(_add, TokenEnum.Token_BoolOp);
			Token t = _accept(TokenEnum.Token_IS);
			if (t != null)
			{
				if (_accept(TokenEnum.Token_NULL) == null)
					_expect("NULL");
				_emit("ISNULL", 0, t);
			}
		}

		void _add() { _binaryLevel(_mul, TokenEnum.Token_AddSubOp); }

		void _mul() { _binaryLevel(_pow, TokenEnum.Token_MulDivOp); }

		void _pow() { _binaryLevel(_unary, TokenEnum.Token_Oper, "^"); }

		void _unary()
		{
			Token t = _accept(TokenEnum.Token_AddSubOp);
			if (t == null) { _primary(); return; }
			_unary();
			if (t.Value == "-")
				_emit("NEG", 0, t);
		}

		void _primary()
		{
			Token t = _peekToken();
			if (t == null)
				_expect("(");
			_next++;
			switch (t.isa)
			{
				case TokenEnum.Token_Number:
					_heap.ToConstantHeap(t, false);
					t.iax.ObjectValue = double.Parse(t.Value, CultureInfo.InvariantCulture);
					t.iax._parser = this;
					_emit("LD", t.iax.Address, t);
					return;
				case TokenEnum.Token_String:
					_heap.ToConstantHeap(t, false);
					t.iax.ObjectValue = t.Value;
					t.iax._parser = this;
					_emit("LD", t.iax.Address, t);
					return;
				case TokenEnum.Token_NULL:
					_emit("LDNULL", 0, t);
					return;
				case TokenEnum.Token_Member:
				case TokenEnum.Token_ID:
					_emit("LD", _term(t), t);
					return;
				case TokenEnum.Token_IIF:
					// cond JF else; a JMP end; else: b; end:
					_expect("(");
					_or();
					Instruction jf = _emit("JF", 0, t);
					_expect(",");
					_or();
					Instruction jmp = _emit("JMP", 0, t);
					_expect(",");
					jf.Arg = _code.Count;
					_or();
					_expect(")");
					jmp.Arg = _code.Count;
					return;
				case TokenEnum.Token_Punct:
					if (t.Value == "(")
					{
						_or();
						_expect(")");
						return;
					}
					break;
			}
			throw new IAException(new object[] { null, null, IAExceptionCodes.IA_TXT_EX_CMD, "IA_MDX_Expression_Engine", "Compile" },
				"Unexpected '" + t.Value + "' in " + _expression);
		}

		/// <summary>
		/// A member name, tuple or other cube term on the heap. Its member is the named member (in
		/// a tuple the calculated one, else the first); names the session does not know leave a
		/// member name without a member and are evaluated as text by the cube.
		/// </summary>
		int _term(Token t)
		{
			Term term = new Term();
			IAMember shown = null;
			ArrayList names = t.Tag as ArrayList ?? (t.isa == TokenEnum.Token_Member ? new ArrayList { t.Value } : new ArrayList());
			foreach (string n in names)
			{
				IAMember m = _command.Session.LookupMember(n);
				if (m == null)
				{
					term.Members.Clear();
					break;
				}
				term.Members.Add(m);
				if (shown == null || (m.IsCalculatedMember && !shown.IsCalculatedMember))
					shown = m;
			}
			if (term.Members.Count == 0)
			{
				term.Text = t.Value;
				shown = null;
			}
			else if (t.isa == TokenEnum.Token_Member)
				t.Name = shown.UniqueName;
			return _toHeap(t, term, shown);
		}

		#endregion

		#endregion
	}
}
