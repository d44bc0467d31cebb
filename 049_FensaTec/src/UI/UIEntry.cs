/*
 * Declares the abstract base for HTML entry objects, requiring each subclass to supply a Value and
 * a Mode, with the HTML type string handed to UIObject at construction.
 */
#region Using Directives
using FensaTec.Utils;
using FensaTec.HTML;
using Sage;
#endregion

namespace FensaTec.UI
{
    /// <summary>
    /// UIEntry
    /// </summary>
    public abstract class UIEntry : UIObject
    {
        // Constructors
        public UIEntry(string htmlType) : base (htmlType){}

        // Public Properties
        public abstract string Value
        {
            get;set;
        }

        public abstract Mode Mode
        {
            get; set;
        }
    }
}
