/*
 * Gives COM callers an operations facade over one member set. Each method forwards to that set or
 * to its IAMemberSetOps, so every change lands in the same operation list used for MDX.
 */
using IAEngine.IAUserCommand;

namespace IAEngine.IAUserSession
{
    public class IAOperations : IIAOperations
    {
        private IAMemberSet _toSet;

        internal IAOperations(IAMemberSet sender)
        {
            _toSet = sender;
        }

        internal void Add(IAMember aMember)
        {
            _toSet.Add(aMember);
        }

        /// <summary>
        /// The afterMember argument here, in AddSet and in AddNamedSet is not used.
        /// </summary>
        internal void AddCalc(string afterMember, IACalcMember aCalcMember)
        {
            _toSet.Add(aCalcMember);
        }

        public void Exclude(IAMember aMember)
        {
            _toSet.Operation.Exclude(aMember);
        }

        internal void AddSet(string afterMember, IAMemberSet aSet)
        {
            _toSet.AddMemberSet(aSet);
        }

        public void AddNamedSet(string afterMember, IANamedSet aSet)
        {
            _toSet.AddNamedSet(aSet);
        }

        public void AddChildren(IAMember ofMember)
        {
            _toSet.Operation.AddChildren(ofMember);
        }

        public void AddMember(IAMember ofMember)
        {
            _toSet.Add(ofMember);
        }

        public void AddDescendants(IAMember ofMember)
        {
            _toSet.Operation.AddDescendants(ofMember);
        }
    }
}
