/*
 * Matches any single literal period, one character at a time, so splitting "a.b.c" with it gives
 * "a", "b" and "c".
 */
namespace IAEngine.IAEngineRx {
    using System.Runtime.CompilerServices;
    using System.Text.RegularExpressions;
    
    
    public class IABracketNameRx : System.Text.RegularExpressions.Regex {
        
        public IABracketNameRx() : 
                base("[\\.]", System.Text.RegularExpressions.RegexOptions.None) {
        }
    }
}
