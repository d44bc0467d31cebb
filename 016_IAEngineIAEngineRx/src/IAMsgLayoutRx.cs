/*
 * Matches a whole line as word, number, then angle-bracketed text, so " Msg 12 <x y>" gives "Msg",
 * "12", "x y".
 */
namespace IAEngine.IAEngineRx {
    using System.Runtime.CompilerServices;
    using System.Text.RegularExpressions;
    
    
    public class IAMsgLayoutRx : System.Text.RegularExpressions.Regex {
        
        public IAMsgLayoutRx() : 
                base("^\\s*(\\w+)\\s*([\\d]+)\\s*<(.+)>$", System.Text.RegularExpressions.RegexOptions.None) {
        }
    }
}
