/*
 * Captures each bracketed segment with its brackets, matching lazily, so "[a][b]" gives two
 * matches, "[a]" and "[b]".
 */
namespace IAEngine.IAEngineRx {
    using System.Runtime.CompilerServices;
    using System.Text.RegularExpressions;
    
    
    public class IACaptureNameRx : System.Text.RegularExpressions.Regex {
        
        public IACaptureNameRx() : 
                base("(\\[.+?\\])", System.Text.RegularExpressions.RegexOptions.None) {
        }
    }
}
