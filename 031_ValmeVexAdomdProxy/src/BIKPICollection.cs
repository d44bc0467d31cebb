using MSADOMD = Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// The KPIs of one cube, keyed by name and built in the constructor.
    /// </summary>
    public class BIKPICollection : BICollectionBase<BIKPI>
    {
        private BICubeDef _oParentBICubeDef;

        public BIKPI this[int index] => IndexedCollection[index];

        public BIKPI this[string index] => KeyedCollection[index];

        internal BIKPICollection(object oADOMDKPICollection, BICubeDef oParentBICubeDef)
        {
            _oParentBICubeDef = oParentBICubeDef;
            AdomdType = oParentBICubeDef.AdomdType;
            if (oADOMDKPICollection is MSADOMD.KpiCollection)
            {
                foreach (MSADOMD.Kpi oKpi in (MSADOMD.KpiCollection)oADOMDKPICollection)
                {
                    AddCollectionItem(oKpi.Name, new BIKPI(oKpi, this));
                }
            }
            AllDataLoaded = true;
        }

        protected override int ReadAllData(bool bCountOnly)
        {
            return Count;
        }
    }
}
