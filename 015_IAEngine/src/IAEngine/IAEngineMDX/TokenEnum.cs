/*
 * Lists the token kinds an MDX tokenizer can report, each with an explicit code from 0 to 32, so
 * reordering lines keeps the numbers. Operators are split by class, such as multiply-divide,
 * add-subtract, boolean, logical and set operators.
 */
namespace IAEngine.IAEngineMDX
{
    public enum TokenEnum : int
    {
        /// <summary>
        /// Zero makes Token_EOS the value of an unset TokenEnum field.
        /// </summary>
        Token_EOS = 0,
        Token_Unknown = 1,
        Token_KeyVar = 2,
        Token_Member = 3,
        Token_Tuple = 4,
        Token_ModifiedID = 5,
        Token_Modifier = 6,
        Token_FunctionName = 7,
        Token_FunctionModifier = 8,
        Token_ExecuteResult = 9,
        Token_Set = 10,
        Token_IIF = 11,
        Token_IS = 12,
        Token_NULL = 13,
        Token_Punct = 14,
        Token_Oper = 15,
        Token_MulDivOp = 16,
        Token_AddSubOp = 17,
        Token_BoolOp = 18,
        Token_LogicalOp = 19,
        Token_SetAddOp = 20,
        Token_SetRangeOp = 21,
        Token_SetUnary = 22,
        Token_NOT = 23,
        Token_ID = 24,
        Token_Number = 25,
        Token_Integer = 26,
        Token_String = 27,
        Token_Branch = 28,
        Token_Label = 29,
        Token_Clrs = 30,
        Token_CExp = 31,
        Token_CExp_end = 32
    }
}
