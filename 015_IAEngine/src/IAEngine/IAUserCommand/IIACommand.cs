using System.Runtime.InteropServices;
using IAEngine;
using IAEngine.IAEngineEnum;
using IAEngine.IAUserSession;

namespace IAEngine.IAUserCommand
{
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IIACommand : IIARoot
    {
        /// <summary>
        /// Execute needs Session to be set before it is called.
        /// </summary>
        IAAxes Axes { get; }
        /// <summary>
        /// Runs raw MDX instead of the query built from the axes; MDXString gives the text that was
        /// last built or run.
        /// </summary>
        bool ExecuteMDXString(string anMDXString);
        string MDXString { get; }

        /// <summary>
        /// run the command on the server, the Session must be present.
        /// </summary>
        /// <returns></returns>
        bool Execute();
        /// <summary>
        /// The current Session reference
        /// </summary>
        IASession Session { get; set; }
        IAResult Result { get; }
        /// <summary>
        /// True when dimension selections have changed since the last execute, so Result may no
        /// longer match the current query.
        /// </summary>
        bool SelectionOutOfSync { get; set; }
        /// <summary>
        /// anIndex is the position within the target axis, and anAxis uses the IAAxisConstants
        /// numbering, in which the filter is 0.
        /// </summary>
        void MoveDimension(string aDimName, IAAxisConstants anAxis, int anIndex, object hint);
    }
}
