/*
 * Holds session measures for COM callers and calls AlphaSort once loading ends. The sender-only
 * constructor fetches measures through IABaseMeasures and wraps each row directly in an IAMeasure;
 * the dimension constructor loads that dimension's members through IABaseMembers instead, wrapping
 * each row in an IAMember before making it an IAMeasure.
 */
using System;
using System.Runtime.InteropServices;
using IAEngine.IAUserCommand;
using IAServiceCore;

namespace IAEngine.IAUserSession
{
   [ComVisible(true)]
   [ClassInterface(ClassInterfaceType.AutoDual)]
   public class IAMeasures : IARootCollection, IIAMeasures
   {
       public IAMeasures()
           : base(null)
       {
       }

       public IAMeasures(IARoot sender)
           : base(sender)
       {
           IABaseMeasures.Load(this.baseSession, null, new  IABase.LoadDelegate(__delegate_load_measures));

           this.AlphaSort();
       }

       public IAMeasures(IARoot sender, IADimension aDimension)
           : base(sender)
       {
           // Adopt runs before myDimensionName is read for the member loader below.
           aDimension.Adopt(this);
           IABaseMembers baseSessMembs = new IABaseMembers(this.baseSession, this.myDimensionName,
                   IABaseMembers.IA_TREEOPS.IA_TO_LOAD_MEMBERS, new IABase.LoadDelegate(__delegate_load));

           this.AlphaSort();
       }

       internal void __delegate_load(object[] a)
       {
           this.Add(new IAMeasure(this, new IAMember(this, a)));
       }

       internal void __delegate_load_measures(object[] a)
       {
           this.Add(new IAMeasure(this, a));
       }

       //  Properties
       public new IAMeasure this[Object index]
       {
           get { return (IAMeasure)this._get_this(index); }
       }
   }
}
