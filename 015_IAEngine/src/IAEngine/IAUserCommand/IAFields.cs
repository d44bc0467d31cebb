/*
 * Typed collection of IAField items over the shared root collection. The indexer casts whatever
 * the base lookup returns, so a non-IAField entry throws InvalidCastException.
 */
using IAEngine.IAEngineEnum;
namespace IAEngine.IAUserCommand
{
    [System.Runtime.InteropServices.ComVisible(true)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class IAFields : IARootCollection, IIAFields, IIARootCollection
    {
        public IAFields(IARoot sender)
            : base(sender)
        {
        }

        #region Indexer
        public IAField this[object index]
        {
            get { return (IAField)_get_this(index); }
        }
        #endregion
    }
}
