using System;

namespace LorriNo
{
    /// <summary>
    /// The argument handed to the background method that the Wait Dialog runs (WorkMethod).
    /// </summary>
    public class WorkMethodEventArgs : EventArgs
    {
    }
}
