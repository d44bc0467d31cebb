using System.Collections;

namespace IAEngine
{
	/// <summary>
	/// Walks the list of an IARootCollection; it starts before the first item, like any enumerator.
	/// </summary>
	public class IARootEnumerator : IEnumerator
	{
		private ArrayList _list;
		private int _position = -1;

		public IARootEnumerator(ArrayList aList)
		{
			_list = aList;
		}

		public bool MoveNext()
		{
			if (_position < _list.Count)
				_position++;
			return IsValid;
		}

		public void Reset()
		{
			_position = -1;
		}

		/// <summary>True while the enumerator stands on an item.</summary>
		public bool IsValid
		{
			get { return _position >= 0 && _position < _list.Count; }
		}

		public object Current
		{
			get { return _list[_position]; }
		}
	}
}
