/*
 * Holds a command's result axes as a collection. When built with a sender, it passes
 * __delegate_fetch_Axes to baseCommand.GetResultAxes as the load callback. That callback adds a
 * filter axis at index -1, then one axis for each count the command reports. The enum indexer
 * reads by integer position. The post-execute passes walk the axes in collection order, pairing
 * the first with AXIS_FILTER and each later axis with the next constant.
 */
using System;

using IAEngine.IAEngineEnum;
using System.Collections;


namespace IAEngine.IAUserCommand
{
    [System.Runtime.InteropServices.ComVisible(true)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class IAResultAxes : IARootCollection, IIAResultAxes
    {
        #region Constructors

        public IAResultAxes()
            : base(null)
        {

        }
        public IAResultAxes(IARoot sender)
            : base(sender)
        {
            baseCommand.GetResultAxes(new IABase.LoadDelegate(__delegate_fetch_Axes));
        }

        #endregion Constructors

        /// <summary>
        /// Collects dimension names from every axis after the first, which the load callback adds
        /// as the filter axis, into h. Those names are then removed from the filter axis, so no
        /// dimension stays on both a result axis and the filter.
        /// </summary>
        internal void CheckValidDimensions()
        {

            ArrayList h = new ArrayList();
            for (int i = 1; i < this.Count; i++)
            {
                this[(IAAxisConstants)i].DimensionNamesTo(h);
            }
             
            this[IAAxisConstants.AXIS_FILTER].RemoveDimensionsNamedIn(h);
        }

        internal void LimitToRowPageInterval(int anInterval)
        {
            this[IAAxisConstants.AXIS_ROWS].LimitToPageInterval(anInterval);
        }

        internal void LimitToColumnPageInterval(int anInterval)
        {
            this[IAAxisConstants.AXIS_COLUMNS].LimitToPageInterval(anInterval);
        }

        /// <summary>
        /// a[0] carries the axis count. For example, a[0] = 2 yields three items: the filter axis
        /// (-1, flag true), then axes 0 and 1.
        /// </summary>
        internal void __delegate_fetch_Axes(Object[] a)
        {
           AddItem = new IAResultAxis(this, -1, true);
            for (int i = 0; i < (int)a[0]; i++)
            {
                AddItem = new IAResultAxis(this, i, false);
            }
        }

        public new IAResultAxis this[IAAxisConstants index]
        {
            get { return (IAResultAxis)_get_this((int)index); }

        }

        /// <summary>
        /// Relies on enumeration order matching the constants: the first item gets AXIS_FILTER and
        /// each next item gets the next integer value.
        /// </summary>
        internal void _postExecuteUpdate(bool forceIt)
        {
            IAAxisConstants _const = IAAxisConstants.AXIS_FILTER;
            foreach (IAResultAxis _axis in this)
            {
                _axis._postExecuteUpdate(_const, forceIt);
                _const = (IAAxisConstants)(((int)_const) + 1);
            }
        }

        /// <summary>
        /// If this collection has the requested type, the callback runs on it alone and no axis is
        /// visited; otherwise each axis runs the same search.
        /// </summary>
        internal void _postExecute(Type aType, IABase.LoadDelegateObject byMethod) {
            if (this.GetType() == aType)
            {
                byMethod(this);
                return;
            }
            foreach (IAResultAxis _axis in this)
            {
                _axis._postExecute(aType, byMethod);
            }
        }
    }
}
