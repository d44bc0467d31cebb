/*
 * Represents one axis of an executed result. The three-argument constructor asks the command for
 * the axis data, which arrives through __delegate_fetch_Axis. That callback records the base
 * reference and name, creates the coordinate and dimension collections, and asks the command to
 * fill both through their own delegates. Later passes prune dimensions by name, limit coordinates
 * to a page interval, and copy result dimensions into empty user axis selections after execution.
 */
using System;
using System.Collections;
using IAEngine.IAEngineEnum;
using IAEngine.IAUserSession;
using IAEngine.IAEngineMDX;

namespace IAEngine.IAUserCommand
{
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class IAResultAxis :
		IARoot, IIARoot, IIAResultAxis
	{
		#region Properties

        private object _myBaseRef;
        private IAResultCoordinates _theCoordinates;
        private IAResultDimensions _theDimensions;
        private bool _firstMemberOnly;
        private IAAxisConstants _onAxis;

        public IAResultAxis()
			: base(null)
		{
        }

        public IAResultAxis(IARoot sender)
			: base(sender)
		{
        }

        public IAResultAxis(IARoot sender, int aIndex, bool firstMemberOnly)
            : base(sender)
        {
            // Result axis indexes start at 0 while the enum is offset by one, so index 0 maps to
            // enum value 1.
            _onAxis = (IAAxisConstants)(aIndex + 1);
            _firstMemberOnly = firstMemberOnly;
            // _firstMemberOnly must already be set here, because the fetch callback passes it to
            // the dimension collection.
            baseCommand.GetResultAxis(__delegate_fetch_Axis, aIndex);
        }

        internal void DimensionNamesTo(ArrayList a)
        {
            if (this._theDimensions != null)
                foreach (IAResultDimension avar in _theDimensions)
                    a.Add(avar.UniqueName);
        }

        /// <summary>
        /// For each name, the lookup repeats until IndexOfNamed_this returns -1, so duplicate
        /// dimensions are all removed. A null dimension collection ends the loop.
        /// </summary>
        internal void RemoveDimensionsNamedIn(ArrayList a)
        {
            foreach (string name in a)
            {
                if (_theDimensions == null)
                    break;
                int hereat;
                while ((hereat = _theDimensions.IndexOfNamed_this(name)) > -1)
                    _theDimensions.RemoveAt(hereat);
            }
        }

        internal void LimitToPageInterval(int anInterval)
        {
            if (_theCoordinates != null)
                _theCoordinates.LimitToPageInterval(anInterval);
        }

        internal void __delegate_fetch_Axis(object[] a)
        {
            _myBaseRef = a[0];
            Name = (string)a[1];
            _theCoordinates = new IAResultCoordinates(this);
            _theDimensions = new IAResultDimensions(this, _firstMemberOnly);
            // Passing this.baseRef relies on _myBaseRef having been set at the top of this
            // callback.
            baseCommand.GetResultDimensionsAndCoordTuples(
                _theCoordinates.__delegate_fetch_Coordinates,
                _theDimensions.__delegate_fetch_Dimensions,
                this.baseRef);
        }

        public IAResultCoordinates ResultCoordinates
        {
            get { return _theCoordinates; }
        }
        public IAResultDimensions ResultDimensions
        {
            get { return _theDimensions; }
        }

        internal override object baseRef
        {
            get
            {
                return _myBaseRef;
            }
        }

        internal override IAAxisConstants onAxis
        {
            get
            {
                return _onAxis;
            }
        }

        /// <summary>
        /// The user axis is updated first. Only when it has no selections yet does this add one
        /// selection per result dimension, in result order. Each selection gets the result member
        /// set if that set has content.
        /// </summary>
        internal void _postExecuteUpdate(IAAxisConstants onAxis, bool forceIt)
        {
            IAAxis anAxis = myAxes[onAxis];
            anAxis._postExecuteUpdate(forceIt);
            if (this._theDimensions == null)
                return;
            IADimSelections aSels = anAxis.DimSelections;
            if (aSels.Count == 0)
            {
                foreach (IAResultDimension resDim in this._theDimensions)
                {
                    IAHierarchy hierName = resDim.Hierarchy;
                    IADimSelection newSel = aSels.AddDimension(hierName);
                    IAMemberSet resMemberSet = resDim.MemberSet;
                    if (resMemberSet.HasContent)
                        newSel.MemberSet = resMemberSet;
                }
            }
        }

        /// <summary>
        /// Applies byMethod to this axis when its exact runtime type matches; otherwise the request
        /// goes down to the dimension collection. That branch needs _theDimensions to be set.
        /// </summary>
        internal void _postExecute(Type aType, IABase.LoadDelegateObject byMethod)
        {
            if (GetType() == aType)
                byMethod(this);
            else
                _theDimensions._postExecute(aType, byMethod);
        }

        #endregion
    }

}
