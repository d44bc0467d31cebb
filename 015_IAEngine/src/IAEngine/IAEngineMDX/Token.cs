using System;
using IAEngine.IAUserSession;
using IAEngine.IAEngineEnum;

namespace IAEngine.IAEngineMDX
{
    /// <summary>
    /// Holds a Token and value for the MDX Calculation Engine.
    /// </summary>
    public class Token
    {
        /// <summary>
        /// An opening perenthesis, used for building MDX syntax.
        /// </summary>
        internal static readonly Token OpenParenthesis = new Token(TokenEnum.Token_Punct, '(');
        /// <summary>
        /// A closing parenthesis, used for building MDX syntax.
        /// </summary>
        internal static readonly Token CloseParenthesis = new Token(TokenEnum.Token_Punct, ')');
        /// <summary>
        /// A comma, used for building MDX syntax.
        /// </summary>
        internal static readonly Token Comma = new Token(TokenEnum.Token_Punct, ',');
        /// <summary>
        /// A colon, used for building MDX syntax.
        /// </summary>
        internal static readonly Token Colon = new Token(TokenEnum.Token_Punct, ':');
        /// <summary>
        /// A period, used for building MDX syntax.
        /// </summary>
        internal static readonly Token Period = new Token(TokenEnum.Token_Punct, '.');
        /// <summary>
        /// An IIF function token, used for building MDX syntax.
        /// </summary>
        internal static readonly Token IIF = new Token(TokenEnum.Token_IIF, "iif");
        /// <summary>
        /// An IS Function token, used for building MDX syntax.
        /// </summary>
        internal static readonly Token IS = new Token(TokenEnum.Token_IS, "is");
        /// <summary>
        /// A Null constant token, used for building MDX syntax.
        /// </summary>
        internal static readonly Token NullConstant = new Token(TokenEnum.Token_NULL, "null");
        /// <summary>
        /// A Key Variable, used for building MDX syntax.
        /// </summary>
        internal static readonly Token KeyIdent = new Token(TokenEnum.Token_KeyVar, null);
        /// <summary>
        /// A Real number constant, used for building MDX syntax.
        /// </summary>
        internal static readonly Token RealConstant = new Token(TokenEnum.Token_Number, null);
        /// <summary>
        /// An integer constant, used for building MDX syntax.
        /// </summary>
        internal static readonly Token IntegerConstant = new Token(TokenEnum.Token_Integer, null);
        /// <summary>
        /// A string constant, used for building MDX syntax.
        /// </summary>
        internal static readonly Token StringConstant = new Token(TokenEnum.Token_String, null);
        /// <summary>
        /// A general variable identifier, used for building MDX syntax.
        /// </summary>
        internal static readonly Token Variable = new Token(TokenEnum.Token_ID, null);
        /// <summary>
        /// A modified identifier, used for building MDX syntax.
        /// </summary>
        internal static readonly Token ModifiedID = new Token(TokenEnum.Token_ModifiedID, null);
        /// <summary>
        /// A function name, used for building MDX syntax.
        /// </summary>
        internal static readonly Token FunctionName = new Token(TokenEnum.Token_FunctionName, null);
        /// <summary>
        /// An operator, used for building MDX syntax.
        /// </summary>
        internal static readonly Token Operator = new Token(TokenEnum.Token_Oper, null);
        /// <summary>
        /// A multiplication or division operator, used for building MDX syntax.
        /// </summary>
        internal static readonly Token MulDivOp = new Token(TokenEnum.Token_MulDivOp, null);
        /// <summary>
        /// An addition or subtraction operator, used for building MDX syntax.
        /// </summary>
        internal static readonly Token AddSubOp = new Token(TokenEnum.Token_AddSubOp, null);
        /// <summary>
        /// A boolean operator, used for building MDX syntax.
        /// </summary>
        internal static readonly Token BoolOperator = new Token(TokenEnum.Token_BoolOp, null);
        /// <summary>
        /// A logical operator, used for building MDX syntax.
        /// </summary>
        internal static readonly Token LogicalOp = new Token(TokenEnum.Token_LogicalOp, null);
        /// <summary>
        /// A logical NOT, used for building MDX syntax.
        /// </summary>
        internal static readonly Token LogicalNOT = new Token(TokenEnum.Token_NOT, null);
        /// <summary>
        /// A branch instruction, used for building MDX syntax.
        /// </summary>
        internal static readonly Token Branch = new Token(TokenEnum.Token_Branch, null);
        /// <summary>
        /// A branch label, used for building MDX syntax.
        /// </summary>
        internal static readonly Token Label = new Token(TokenEnum.Token_Label, null);
        /// <summary>
        /// An opening squigly bracket, used for building MDX syntax.
        /// </summary>
        internal static readonly Token OpenSet = new Token(TokenEnum.Token_Set, '{');
        /// <summary>
        /// A closing squigly bracket, used for building MDX syntax.
        /// </summary>
        internal static readonly Token CloseSet = new Token(TokenEnum.Token_Set, '}');
        
        TokenEnum _isa;
        HeapEntry _iax;
        object _v;
        string _name;
        string _modifier;
        int lex_start, lex_end;      // where id begins in MDX
        int val_start, val_end;		// pos of id parts 

        object _external_tag;

        /// <summary>
        /// Initialize a new Token object.
        /// </summary>
        /// <param name="isa">The token enumeration type for this token object</param>
        /// <param name="v">token value</param>
        public Token(TokenEnum isa, object v)
            : this(isa, v, -1, -1) 
        { 
        }
        /// <summary>
        /// Initilize a new IATocken object.
        /// </summary>
        /// <param name="isa">The token enumeration type for this token object</param>
        /// <param name="v">The token value</param>
        /// <param name="_start">The start of the id</param>
        /// <param name="_end">The end of the id</param>
        public Token(TokenEnum isa, object v, int _start, int _end)
        {
            _isa = isa;
            _v = v;
            // Positions are -1 when not given, so IsAt is false for every non-negative position.
            // val_start and val_end stay 0 until set, so IsValueAt(0) is true for such a token.
            this.lex_start = _start;
            this.lex_end = _end;
            _name = _modifier = null;
            _iax = null;
        }

        /// <summary>
        /// A null heap entry means the token carries no computed value. Then RealValue and SetValue
        /// give NaN, SetObject, ObjectValue, Member and Parser give null, and their setters do
        /// nothing.
        /// </summary>
        internal HeapEntry iax
        {
            get { return _iax; }
            set { _iax = value; }
        }
        /// <summary>
        /// The external tag for the Token object.
        /// </summary>
        public object Tag
        {
            get { return _external_tag; }
            set { _external_tag = value; }
        }
        /// <summary>
        /// the position of the value in the expression the tokin belongs to
        /// </summary>
        public Int32 ValueStartsAt { get { return val_start; } set { val_start = value; } }

        /// <summary>
        /// the position of the value in the expression the tokin belongs to
        /// </summary>
        public Int32 ValueEndsAt { get { return val_end; } set { val_end = value; } }

        /// <summary>
        /// the position of the id in the expression the tokin belongs to
        /// </summary>
        public Int32 StartsAt { get { return lex_start; } set { lex_start = value; } }

        /// <summary>
        /// the position of the id in the expression the tokin belongs to
        /// </summary>
        public Int32 EndsAt { get { return lex_end; } set { lex_end = value; } }

        /// <summary>
        /// Display the token object's string representation.
        /// </summary>
        public string ToString()
        {
            // For example, OpenParenthesis prints "Token: Token_Punct = ( at (-1,-1)".
            return String.Format("Token: {0} = {1} at ({2},{3})", this._isa.ToString(), Convert.ToString(this._v), this.lex_start, this.lex_end);
        }
        /// <summary>
        /// A boolean value indicating whether this token object is a end of statement.
        /// </summary>
        internal bool EOS { get { return this._isa == TokenEnum.Token_EOS; } }
        /// <summary>
        /// The token enumerator value for the Token object.
        /// </summary>
        public TokenEnum isa { get { return this._isa; } set { this._isa = value; } }
        /// <summary>
        /// The name of the Token object.
        /// </summary>
        public string Name { get { return this._name; } set { this._name = value; } }
        /// <summary>
        /// The modified name of the Token object.
        /// </summary>
        public string Modifier { get { return this._modifier; } set { this._modifier = value; } }
        /// <summary>
        /// The IAMember object for the Token object.
        /// </summary>
        public IAMember Member { get { return this._iax != null ? (IAMember)this._iax._m : null; } set { if (this._iax != null) this._iax._m = value; } }

        /// <summary>
        ///  The parser for this token
        /// </summary>
        public IA_MDX_Expression_Engine Parser { get { return this._iax == null ? null : this._iax._parser; } }
        /// <summary>
        /// The real and set object value for our Token object.
        /// </summary>
        public string Value
        {
            get
            {
                // The raw value is given as text, so a char value such as '(' reads as "(".
                return this._v == null ? null : this._v.ToString();
            }
        }
        /// <summary>
        /// A bool value indicating whether we have a real value.
        /// </summary>
        public bool HasRealValue { get { return this._iax != null; } }
        /// <summary>
        /// The double real value of the Token object.
        /// </summary>
        public double RealValue { get { return this._iax == null ? Double.NaN : this._iax.RealValue; }}
        /// <summary>
        /// The double set value of the Token object.
        /// </summary>
        public double SetValue
        {
            get
            {
                if (this._iax != null)
                {
                    object v = this._iax.SetObject;

                    try
                    {
                        return Convert.ToDouble(v);
                    }
                    catch { }
                }
                return Double.NaN;
            }

        }

        internal double SetRealValue
        {
            // The write is dropped when no heap entry is attached, as it is in the Member,
            // SetObject and ObjectValue setters.
            set { if (this._iax != null) this._iax._v = value; }
        }
        /// <summary>
        /// The set object of the Token object.
        /// </summary>
        public object SetObject
        {
            get { return this._iax == null ? null : this._iax.SetObject; }
            set { if (this._iax != null) this._iax.SetObject = value; }
        }
        /// <summary>
        /// The object valued for the Token object.
        /// </summary>
        public object ObjectValue
        {
            get { return this._iax == null ? null : this._iax.ObjectValue; }
            set { if (this._iax != null) this._iax.ObjectValue = value; }
        }
        /// <summary>
        /// The integer value of our Token object.
        /// </summary>
        internal int IntValue
        {
            // Convert.ToInt32 gives 0 for a null value and rounds a double to the nearest integer,
            // ties to even, so 2.5 gives 2 and 3.5 gives 4.
            get { return Convert.ToInt32(this._v); }
        }
        /// <summary>
        /// A bool value indicating whether this Token object is the same type of another Token object.
        /// </summary>
        /// <param name="t">A Token object to compare</param>
        /// <returns>A bool value indicating whether both Tokens are the same type of Token.</returns>
        internal bool Isa(Token t)
        {
            // A null Value on either side matches any value of the same type. So
            // t.Isa(Token.Operator) holds for every Token_Oper token, while OpenSet and CloseSet
            // share Token_Set and differ only by '{' and '}'. Values are compared as text, so a
            // char '(' matches a string "(". The static tokens above are single shared instances,
            // so setting isa, Name or Tag on one changes it for every user.
            return this.isa == t.isa && (t.Value == null || this.Value == null || this.Value == t.Value);
        }
        /// <summary>
        /// A bool value indicating whether this Token object is the same type of another TokenEnum object.
        /// </summary>
        /// <param name="toktype">A TokenEnum object to compare</param>
        /// <returns>A bool value indicating whether both Tokens are the same type of TokenEnum.</returns>
        internal bool Isa(TokenEnum toktype)
        {
            return this.isa == toktype;
        }
        /// <summary>
        /// A Boolean value indicating whether the current MDX stream is on this Token object
        /// </summary>
        /// <param name="aPos">The current MDX stream</param>
        /// <returns>A boolean value indiciating whether the current MDX stream is on this Token object</returns>
        public bool IsAt(int aPos)
        {
            // Both ends are inclusive: a token at (3,7) covers positions 3 through 7.
            return aPos >= this.lex_start && aPos <= this.lex_end;
        }
        /// <summary>
        /// A bool value indicating whether this Value object is the same one as another Value object.
        /// </summary>
        /// <param name="aPos">A Value to compare to this Value</param>
        /// <returns>A bool value indicating whether this Value object is the same one as another Value object.</returns>
        public bool IsValueAt(int aPos)
        {
            return aPos >= this.val_start && aPos <= this.val_end;
        }

        public string DisplayString()
        {
            switch (_isa)
            {
                // Member, identifier and number tokens show their set object's text when one is
                // attached. Every other kind, and those without one, show the raw value.
                case TokenEnum.Token_Member:
                case TokenEnum.Token_ID:
                case TokenEnum.Token_Number:
                    // Get name from mdx_parser
                    object o = SetObject;
                    if (o != null)
                        return Convert.ToString(o);
                    else return Value;
                default:
                    return Value;
            }
        }
    }
}
