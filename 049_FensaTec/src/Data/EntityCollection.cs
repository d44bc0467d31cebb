/*
 * Wraps a COM entity collection so callers get Entity objects instead of raw IeWareEntity
 * references. Each Add and navigation call forwards to the COM collection and wraps its result in
 * a new Entity. Eof and Bof pass straight through to its EOC and BOC checks. The finalizer
 * releases the COM reference and logs any failure instead of throwing.
 */
using System;
using FensaTec.Wrapper;

namespace FensaTec.Data
{
	/// <summary>
	/// Summary description for EntityCollection.
	/// </summary>
	public class EntityCollection
	{
		internal IeWareEntityCollection FEntityCollection;

		internal EntityCollection(IeWareEntityCollection SetCollection)
		{
			FEntityCollection = SetCollection;
		}
		~EntityCollection()
		{
			try
			{
				if (FEntityCollection!=null)
				{
					// The IsComObject check keeps ReleaseComObject from being called on a non-COM
					// object, which would throw.
					if (System.Runtime.InteropServices.Marshal.IsComObject(FEntityCollection)) System.Runtime.InteropServices.Marshal.ReleaseComObject(FEntityCollection);
				}
			}
			catch(Exception e)
			{
				CRMWrapper.LogDotNetErrorMessage("EntityCollection", "Destructor", e.Message);
			}
		}
		public Entity Add()
		{
			// Passes a null field and an empty value, the same call shape the field/value overload
			// uses.
			return new Entity((IeWareEntity)FEntityCollection.Add(null,""));
		}
		
		public Entity Add(Entity NewEntity)
		{
			return new Entity((IeWareEntity)FEntityCollection.Add(NewEntity.iEntity,""));
		}
		
		public Entity Add(string fieldName, string fieldValue)
		{
			return new Entity((IeWareEntity)FEntityCollection.Add(fieldName,fieldValue));
		}
		
		public void Delete(Int32 Index)
		{
			FEntityCollection.Delete(Index);
		}
		public Boolean Eof()
		{
			return FEntityCollection.EOC();
		}
		public Boolean Bof()
		{
			return FEntityCollection.BOC();
		}
		public Entity GetFirst()
		{
			return new Entity((IeWareEntity)FEntityCollection.GetFirst());
		}
		public Entity GetNext()
		{
			return new Entity((IeWareEntity)FEntityCollection.GetNext());
		}
		public Entity GetLast()
		{
			return new Entity((IeWareEntity)FEntityCollection.GetLast());
		}
	}
}
