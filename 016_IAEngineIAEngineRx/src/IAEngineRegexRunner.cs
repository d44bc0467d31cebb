/*
 * Each class here fixes one regular expression pattern with no options, so callers build a ready
 * matcher by type instead of passing pattern text; the patterns cover single-digit placeholders,
 * named {word} inserts, anchor elements and their &amp;-separated query parameters.
 */
namespace IAEngine.IAEngineRx
{
    using System.Text.RegularExpressions;
    public class IAInsertNameRx : Regex
    {
        public IAInsertNameRx()
            : base("\\{\\%\\d\\}", System.Text.RegularExpressions.RegexOptions.None)
        {
        }
    }
    public class IAInsertStringRx : Regex
    {
        /// <summary>
        /// Only word characters may sit between the braces, so {%1}, {$1} and {#1} are not matched
        /// here.
        /// </summary>
        public IAInsertStringRx()
            : base("\\{\\w+?\\}", System.Text.RegularExpressions.RegexOptions.None)
        {
        }
    }
    public class IAAHRefRx : Regex
    {
        /// <summary>
        /// Without Singleline the lazy .*? cannot cross a newline, and each match ends at the first
        /// closing &lt;/a&gt;.
        /// </summary>
        public IAAHRefRx()
            : base("(<a\\s*href\\s*=\\s*.*?</a>)", System.Text.RegularExpressions.RegexOptions.None)
        {
        }
    }
    public class IAHRefRx : Regex
    {
        /// <summary>
        /// Group 1 is the text after ? up to the first &amp;amp;, group 2 runs to &gt;, and group 3
        /// is the link text before the next &lt;.
        /// </summary>
        public IAHRefRx()
            : base("\\?([^&]*?)&amp;([^>]*?)>([^<]*?)<", System.Text.RegularExpressions.RegexOptions.None)
        {
        }
    }
    public class IAHRefParamRx : Regex
    {
        /// <summary>
        /// A parameter is matched only when &amp;amp; follows it, so the last one in "a&amp;amp;b"
        /// is left out.
        /// </summary>
        public IAHRefParamRx()
            : base("([^&]+)&amp;", System.Text.RegularExpressions.RegexOptions.None)
        {
        }
    }
    // The sequence extractors and the item/number placeholders of the report-link patterns
    // (RSLinking): a placeholder carries its one-digit position at index 2, as {%1} does.
    public class IADigitSeqRx : Regex
    {
        public IADigitSeqRx()
            : base("\\d+", System.Text.RegularExpressions.RegexOptions.None)
        {
        }
    }
    public class IALetterSeqRx : Regex
    {
        /// <summary>
        /// Unlike \w below, this takes letters of any script but no digits or underscores.
        /// </summary>
        public IALetterSeqRx()
            : base("\\p{L}+", System.Text.RegularExpressions.RegexOptions.None)
        {
        }
    }
    public class IACharSeqRx : Regex
    {
        public IACharSeqRx()
            : base("\\w+", System.Text.RegularExpressions.RegexOptions.None)
        {
        }
    }
    public class IAInsertItemRx : Regex
    {
        public IAInsertItemRx()
            : base("\\{\\$\\d\\}", System.Text.RegularExpressions.RegexOptions.None)
        {
        }
    }
    public class IAInsertNumRx : Regex
    {
        public IAInsertNumRx()
            : base("\\{\\#\\d\\}", System.Text.RegularExpressions.RegexOptions.None)
        {
        }
    }
}
