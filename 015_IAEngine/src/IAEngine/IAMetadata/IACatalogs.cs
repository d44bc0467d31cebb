/*
 * Builds a COM-visible collection of catalogs: the sender constructor asks IABaseCatalogs.Load to
 * enumerate catalogs over the parent's connection, and each row passed back to __delegate_load
 * becomes an IACatalog added here.
 */
using System;
using IAServiceCore;
using System.Runtime.InteropServices;


namespace IAEngine.IAMetadata
{
   [ComVisible(true)]
   [ClassInterface(ClassInterfaceType.AutoDual)]
   public class IACatalogs : IARootCollection, IIACatalogs
   {
      /// <summary>
      /// The parameterless constructor loads nothing, so the collection starts empty.
      /// </summary>
      public IACatalogs()
          : base(null)
      {
      }
      public IACatalogs(IARoot sender)
          : base(sender)
      {
          IABaseCatalogs.Load((IABaseConnection)onConnection(), new IABase.LoadDelegate(__delegate_load));
      }
      
      //  Delegate
      internal void __delegate_load(object[] a)
      {
         IACatalog aCatalog = new IACatalog(this, a);
         this.Add(aCatalog);
      }

      //  Properties
      public new IACatalog this[Object index]
      {
         get { return (IACatalog)this._get_this(index); }
      }
   }
}
