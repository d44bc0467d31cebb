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
        public IAInsertStringRx()
            : base("\\{\\w+?\\}", System.Text.RegularExpressions.RegexOptions.None)
        {
        }
    }
    public class IAAHRefRx : Regex
    {
        public IAAHRefRx()
            : base("(<a\\s*href\\s*=\\s*.*?</a>)", System.Text.RegularExpressions.RegexOptions.None)
        {
        }
    }
    public class IAHRefRx : Regex
    {
        public IAHRefRx()
            : base("\\?([^&]*?)&amp;([^>]*?)>([^<]*?)<", System.Text.RegularExpressions.RegexOptions.None)
        {
        }
    }
    public class IAHRefParamRx : Regex
    {
        public IAHRefParamRx()
            : base("([^&]+)&amp;", System.Text.RegularExpressions.RegexOptions.None)
        {
        }
    }
}
