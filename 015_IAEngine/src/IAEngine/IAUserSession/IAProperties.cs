/*
 * Collects the properties of the sender. The constructor asks IABaseProperties to load them using
 * the sender's dimension, hierarchy, level and member names. Each returned row arrives through
 * __delegate_load and is added as an IAProperty.
 */
using IAEngine.IAEngineEnum;
using IAEngine.IAUserSession;
using IAEngine.IAUserCommand;

namespace IAEngine.IAUserSession
{
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class IAProperties : IARootCollection, IIAProperties, IIARootCollection
    {
        public IAProperties(IARoot sender)
            : base(sender)
        {
            IABaseProperties.Load(baseSession, sender.myDimensionName, sender.myHierarchyName, sender.myLevelName, sender.myMemberName, __delegate_load);
        }

        /// <summary>
        /// Searches linearly for an exact, case-sensitive name match. It returns the first match's
        /// value as text, or null when nothing matches or the value is null.
        /// </summary>
        public string PropertyByName(string aName)
        {
            foreach (IAProperty prop in this)
            {
                if (prop.Name == aName)
                {
                    object v = prop.Value;
                    return (v == null) ? null : v.ToString();
                }
            }
            return null;
        }


        #region Internal Delegates

        internal void __delegate_load(object[] a)
        {
            this.Add(new IAProperty(this, a));
        }

        #endregion

        #region Indexer
        public IAProperty this[object index]
        {
            get { return (IAProperty)_get_this(index); }

        }
        #endregion
    }
}
