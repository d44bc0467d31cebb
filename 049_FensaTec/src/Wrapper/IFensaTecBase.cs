/*
 * COM-visible entry point taking an ICrmWebObject, plugin file, function name and trust level
 * string.
 */
using System.Runtime.InteropServices;
using System.Runtime.Versioning;

namespace FensaTec.Wrapper
{
    [ComVisible(true)]
    public interface IFensaTecBase

    {	
        #region PUBLIC
        void ExecWebPage(ICrmWebObject WebObject, string APluginFile, string AFunctionToCall, string trustLevel);
        #endregion
    }
}
