/*
 * Carries one integrated items list, created empty, named DeletedItems.
 */
using Sage.Utilities;


namespace Sage.OtlSyncFramework
{
    public class SOSF_DeletedItemsReport
    {
        public SOSF_IntegratedItemsList DeletedItems = new SOSF_IntegratedItemsList();
    }
}
