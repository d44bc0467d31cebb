namespace IAEngine
{
	/// <summary>
	/// The call-backs through which the schema loaders (IABase*) hand each row they read to the object
	/// that asked for it.
	/// </summary>
	public class IABase
	{
		/// <summary>One schema row as an array of column values.</summary>
		public delegate void LoadDelegate(object[] aRow);
		/// <summary>A row with its position in the result.</summary>
		public delegate void LoadDelegateArray(object anIndex, object[] aRow);
		/// <summary>A whole object (a data set or an engine object) at once.</summary>
		public delegate void LoadDelegateObject(object anObject);
	}
}
