/*
 * Captures one bracketed span greedily, from the first "[" to the last "]", so "[a][b]" gives one
 * match, "[a][b]".
 */
namespace IAEngine.IAEngineRx {
    using System.Runtime.CompilerServices;
    using System.Text.RegularExpressions;
    
    
    public class IAEnclBrktRx : System.Text.RegularExpressions.Regex {
        
        public IAEnclBrktRx() : 
                base("(\\[.+\\])", System.Text.RegularExpressions.RegexOptions.None) {
        }
    }
}
