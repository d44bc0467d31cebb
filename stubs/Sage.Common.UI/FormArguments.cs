// Stand-in for the ERP desktop's form framework (Sage.Common.UI): the arguments that a menu
// option hands to the form it opens. Called members only.
using System.Collections;

namespace Sage.Common.UI
{
    public enum eParameterType
    {
        None,
    }

    public interface IFormArguments
    {
        eParameterType ParameterType { get; }
        IList Parameters { get; }
    }

    /// <summary>The arguments the desktop builds from a menu option's parameters.</summary>
    public class FormArguments : IFormArguments
    {
        public FormArguments(eParameterType parameterType, params object[] parameters)
        {
            ParameterType = parameterType;
            Parameters = new ArrayList(parameters);
        }

        public eParameterType ParameterType { get; private set; }
        public IList Parameters { get; private set; }
    }
}
