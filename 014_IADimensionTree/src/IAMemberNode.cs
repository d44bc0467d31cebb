namespace IADimensionTree {
	/// <summary>
	/// Summary description for IAMemberNode.
	/// </summary>
	public class IAMemberNode: IADimensionTree.IANode {
		/// <summary>
		/// Untyped; callers must cast to whatever they stored.
		/// </summary>
		private object p_theMember;
		public IAMemberNode(){}
		
		
		public object theMember	
		{
			get { return p_theMember;}
			set { p_theMember = value;}
		}
	}
}
