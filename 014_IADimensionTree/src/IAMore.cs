namespace IADimensionTree {
	/// <summary>
	/// Summary description for IAMore.
	/// </summary>
	public class IAMore {
		public IAMore(int pos) {
			thisPosition = pos;
		}
		/// <summary>
		/// Public field, so it can change after construction.
		/// </summary>
		public int thisPosition;
	}
}
