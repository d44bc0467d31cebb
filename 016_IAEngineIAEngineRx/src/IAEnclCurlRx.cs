/*
 * Captures one braced span greedily, from the first "{" to the last "}", so "{a}{b}" gives one
 * match, "{a}{b}".
 */
namespace IAEngine.IAEngineRx {
    using System.Runtime.CompilerServices;
    using System.Text.RegularExpressions;
    
    
    public class IAEnclCurlRx : System.Text.RegularExpressions.Regex {
        
        public IAEnclCurlRx() : 
                base("(\\{.+\\})", System.Text.RegularExpressions.RegexOptions.None) {
        }
    }
}
