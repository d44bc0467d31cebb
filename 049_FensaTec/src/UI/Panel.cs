using System;
using System.Collections;
using System.Collections.Generic;

namespace FensaTec.UI
{
    /// <summary>
    /// Abstract class that defines a panel, this panel can hold many different user control (UIObject) items
    /// </summary>
    /// <remarks>
    /// This class extends UIObjects and implements the IList&lt;UIObject&gt; interface
    /// </remarks>
    public abstract class Panel : UIObject , IList<UIObject>
    {
        /// <summary>
        /// Items are rendered in list order; the list accepts null and duplicate entries.
        /// </summary>
        private List<UIObject> _items = new List<UIObject>( 3 );

        /// <summary>
        /// Every panel is an HTML table; subclasses fill the body from the items.
        /// </summary>
        public Panel()
            : base( "table" )
        {
            //by default table will not have a border
            AddAttribute( "border", "0" );
        }


        /// <summary>
        /// Construct a new table and add user control (UIObjects) to it.
        /// </summary>
        /// <param name="items">UIObject items to be added to this HTML table</param>
        public Panel( params UIObject[] items )
            : this()
        {
            // A null params array throws here; a null element is added as it is.
            foreach( UIObject uio in items )
                Add( uio );
        }

        #region IList<UIObject> Members

        public UIObject this[int index]
        {
            get
            {
                return _items[index];
            }
            set
            {
                _items[index] = value;
            }
        }

        public int IndexOf( UIObject item )
        {
            return _items.IndexOf( item );
        }

        public void Insert( int index, UIObject item )
        {
            _items.Insert( index, item );
        }

        public void RemoveAt( int index )
        {
            _items.RemoveAt( index );
        }

        #endregion

        #region ICollection<UIObject> Members

        public void Add( UIObject item )
        {
            _items.Add( item );
        }

        /// <summary>
        /// removes all UIObjects in this panel
        /// </summary>
        public void Clear()
        {
            _items.Clear();
        }

        public bool Contains( UIObject item )
        {
            return _items.Contains( item );
        }

        public void CopyTo( UIObject[] array, int arrayIndex )
        {
            _items.CopyTo( array, arrayIndex );
        }

        public int Count
        {
            get
            {
                return _items.Count;
            }
        }

        /// <summary>
        /// Always false; the panel can be changed in place.
        /// </summary>
        public bool IsReadOnly
        {
            get
            {
                return false;
            }
        }

        public bool Remove( UIObject item )
        {
            return _items.Remove( item );
        }

        #endregion

        #region IEnumerable<UIObject> Members

        public IEnumerator<UIObject> GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        #endregion

 
    }
}
