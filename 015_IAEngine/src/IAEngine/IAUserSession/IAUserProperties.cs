/*
 * Fills a collection of user properties on construction: a level's properties when the sender has
 * no member name, and one member's properties otherwise. Callers can also add name and value pairs
 * to it.
 */
using System.Runtime.InteropServices;

namespace IAEngine.IAUserSession
{
    /// <summary>
    /// Summary description for IAUserProperties.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class IAUserProperties : IARootCollection, IIAUserProperties
    {
        public IAUserProperties() : base(null)
        {
        }

        /// <summary>
        /// The sender must not be null, since its level and member names select the query.
        /// </summary>
        public IAUserProperties(IARoot sender) : base(sender)
        {
            if (sender.myMemberName == null)
            {
                IABaseLevels.IABaseUserProperties((IABaseSession)baseSession, sender.myLevelName, new IABase.LoadDelegate(__delegate_load));
            }
            else
            {
                IABaseMember.IABaseUserProperties((IABaseSession)baseSession, sender.myLevelName, sender.myMemberName, new IABase.LoadDelegate(__delegate_load));
            }
        }

        /// <summary>
        /// Returns the new property after adding it, so the caller can keep working with it.
        /// </summary>
        public IAUserProperty Add(string aName, string aValue)
        {
            IAUserProperty aMP = new IAUserProperty(this, aName, aValue);
            Add(aMP);
            return aMP;
        }
        
        internal void __delegate_load(object[] a)
        {
            Add(new IAUserProperty((IARoot)this, a));
        }

        public new IAUserProperty this[object index]
        {
            get
            {
                return (IAUserProperty)base._get_this(index);
            }
        }
    }
}
