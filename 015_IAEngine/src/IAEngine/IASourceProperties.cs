/*
 * Collects source properties for COM callers: IABaseSourceProperties.Load gets either the parent's
 * connection or a provider string, and calls __delegate_load back once per row, which wraps the
 * row in an IASourceProperty and adds it.
 */
using System;
using IAServiceCore;
using System.Runtime.InteropServices;


namespace IAEngine
{
   [ComVisible(true)]
   [ClassInterface(ClassInterfaceType.AutoDual)]
   public class IASourceProperties : IARootCollection, IIASourceProperties
   {
       public IASourceProperties()
           : base(null)
       {
       }

       public IASourceProperties(IARoot sender)
           : base(sender)
       {
           IABaseSourceProperties.Load((IABaseConnection)this.onConnection(), new IABase.LoadDelegate(__delegate_load));
       }

       /// <summary>
       /// Loads by provider name instead of through the parent's connection.
       /// </summary>
       public IASourceProperties(IARoot sender, string aProvider)
           : base(sender)
       {
           IABaseSourceProperties.Load(aProvider, new IABase.LoadDelegate(__delegate_load));
       }

       internal void __delegate_load(object[] a)
       {
           IASourceProperty aProp = new IASourceProperty(this, a);
           this.Add(aProp);
       }

       //  Properties
       public new IASourceProperty this[Object index]
       {
           get { return (IASourceProperty)this._get_this(index); }
       }
   }
}
