/*
 * Group 1 captures only the text inside each bracket pair, matched lazily, so "[a][b]" yields "a"
 * and then "b".
 */
namespace IAEngine.IAEngineRx {
    using System.Runtime.CompilerServices;
    using System.Text.RegularExpressions;
    
    
    public class IAParseNameRx : System.Text.RegularExpressions.Regex {
        
        public IAParseNameRx() : 
                base("\\[(.+?)\\]", System.Text.RegularExpressions.RegexOptions.None) {
        }
    }
}
