/*
 * Collects error code and object pairs in insertion order for one owner; entries are added from
 * inside the assembly and read by index, with indexes at or past Count answered by a zero code or
 * null instead of an exception.
 */
using System;
using System.Collections;

// We need the following for throwing exceptions
using IAEngine.IAEngineEnum;

namespace IAEngine
{
	/// <summary>
	/// IAErrorBlock maintains a list of exceptions that may be returned from 
	/// calls to IA.
	/// </summary>
	public class IAErrorBlock
	{
		#region Private Members
		private object _owner;
		private ArrayList _theBlock;
		#endregion

		#region Public Constructors, Destructors & Initializers

		public IAErrorBlock(object sender)
		{
			_owner = sender;
			_theBlock = new ArrayList();
		}

		#endregion

		#region Public methods
		internal void Add(IAExceptionCodes anErr, object anObj)
		{
			_theBlock.Add(new _errorBlockElement(anErr, anObj));
		}
		#endregion
		#region Public Properties
		public int Count
		{
			get
			{
				return _theBlock.Count;
			}
		}

		/// <summary>
		/// Returns the enum's zero value when the index is at or past Count.
		/// </summary>
		public IAExceptionCodes GetCode(int anIndex)
		{
			if (anIndex < _theBlock.Count)
				return ((_errorBlockElement)_theBlock [anIndex]).e;
			else
				return 0;
		}

		/// <summary>
		/// The stored object is cast to string, so an entry holding any other non-null type throws
		/// here; GetErrorObject returns it uncast.
		/// </summary>
		public string GetError (int anIndex)
		{
			if (anIndex < _theBlock.Count)
				return (string) ((_errorBlockElement)_theBlock[anIndex]).o;
			else
				return null;
		}

		public object GetErrorObject (int anIndex)
		{
			if (anIndex < _theBlock.Count)
				return ((_errorBlockElement)_theBlock[anIndex]).o;
			else
				return null;
		}


		#endregion

		#region Internal Structures & Classes

		internal struct _errorBlockElement
		{
			internal IAExceptionCodes e;
			internal object o;
			internal _errorBlockElement(IAExceptionCodes _e, object _o)
			{
				e = _e;
				o = _o;
			}
		}

		#endregion

	}
}
