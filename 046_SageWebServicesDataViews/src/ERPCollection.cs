/*
 * Typed wrapper over ViewCollection for row type T. The indexer and First cast the base items to
 * T. Owner sets a new T as the query owner when none is set. Joins copies the join list passed to
 * the constructor into the base join collection the first time it is read while empty.
 */
using System.Collections.Generic;
using System.ComponentModel;
using Sage.ObjectStore;

namespace Sage.Web.Services.DataViews
{
    public class ERPCollection<T> : Sage.Common.DataAccess.ViewCollection where T : Sage.Common.DataAccess.View, new()
    {
        /// <summary>
        /// May be null, in which case Joins adds nothing.
        /// </summary>
        List<Join> _joins; 

        public ERPCollection(List<Join> joins)
        {
            _joins = joins;
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual T this[int index]
        {
            // The cast throws InvalidCastException if a stored item is not a T.
            get { return (T)base[index]; }
            set { base[index] = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override Sage.ObjectStore.PersistentObject Owner
        {
            get
            {
                // Gives the query an owner of type T before the base owner is returned; once set,
                // it is not replaced.
                if (Query.Owner == null)
                {
                    Query.Owner = new T();
                }
                return (base.Owner);
            }
            set
            {
                base.Owner = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual T First
        {
            get { return (T)base.First; }
        }
        public override Joins Joins
        {
            get
            {
                Joins joinList = base.Joins;
                
                // Copies only while the base list is empty, so repeated reads do not add the same
                // joins twice.
                if(joinList.Count == 0 && _joins != null)
                {
                    foreach (Join join in _joins)
                    {
                        joinList.Add(join);
                    }
                }
                return (joinList);
            }
        }
    }
}
