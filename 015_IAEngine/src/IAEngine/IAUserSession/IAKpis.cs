/*
 * Loads all of the session's KPIs into a collection when built with a sender, one object per row
 * through a callback. It hands out the KPIs whose dimension and hierarchy names match a request.
 */
using System;
using System.Runtime.InteropServices;

using IAEngine.IAEngineEnum;

namespace IAEngine.IAUserSession
{
    /// <summary>
    /// Summary description for IAKpis.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class IAKpis : IARootCollection, IIAKpis
    {
        public IAKpis() : base((global::IAEngine.IARoot)null)
        {
        }

        public IAKpis(IARoot sender) : base(sender)
        {
            try
            {
                // Any exception is caught and dropped, so a failed load leaves the collection
                // empty or only partly filled.
                IABaseKpis.Load((IABaseSession)baseSession, null, new IABase.LoadDelegate(__delegate_load_Kpis));

            }
            catch (Exception xc) { string emsg = xc.Message; }
        }

        internal void __delegate_load_Kpis(object[] a)
        {
            Add(new global::IAEngine.IAUserSession.IAKpi((global::IAEngine.IARoot)this, a));
        }

        public new IAKpi this[object index]
        {
            get
            {
                return (global::IAEngine.IAUserSession.IAKpi)base._get_this(index);
            }
        }

        /// <summary>
        /// Names are compared exactly, so differently cased names do not match.
        /// </summary>
        internal void LoadKpis(string dimensionName, string hierarchyName, IABase.LoadDelegateObject byMethod)
        {
            foreach (IAKpi aKpi in this)
            {
                if (aKpi.DimensionName == dimensionName && aKpi.HierarchyName == hierarchyName)
                    byMethod(aKpi);
            }
        }
    }
}
