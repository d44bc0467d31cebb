using System;
using FensaTec.Wrapper;

namespace FensaTec.Utils
{
	/// <summary>Gets the unique keys for each table in the KEYS array item in the database.</summary>
	/// <remarks>Get and Set KeyIDs via keys collection
	///		<list type="bullet">
	///		<item><description>Get a key by ID</description>
	///		<code>
	///		int key_0_0 =CRMwebpage.Keys.getKey(0); //eg 40
	///		</code></item>
	///		<item><description>Get a key by table name</description>
	///		<code>
	///		int keyCompany = CRMwebpage.Keys.getKey("Company"); //eg 40
	///		</code></item>
	///		<item><description>Using indexer<see cref="Indexer"/> to get a specific key&lt;this[int]&gt;</description>
	///		<code>
	///		int key_0_0 = CRMwebpage.Keys[0]; //eg 40
	///		</code></item>
	///		<item><description>Using indexer&lt;this[string]&gt;</description>
	///		<code>
	///		int keyCompany = CRMwebpage.Keys["Company"]; //eg 40
	///		</code></item>
	///  </list>
	/// <para>For more information on Keys see <see cref="Indexer"/></para>
	/// </remarks>
	/// <seealso cref="Web.Keys">WebObject Keys</seealso>
	/// <seealso cref="IeWareKeys">IeWareKeys</seealso>
	public class Keys
	{
		/// <summary>Constructor</summary>
		internal Keys()
		{
		}

		/// <include file='XMLInclude.xml' path='//Indexer/ints/getter[@name="keys"]/item/*' />
		public int this[int Index]
		{
			get
			{
				return CRMWrapper.ICrmKeys.GetKey( Index );
			}
			set
			{
				CRMWrapper.ICrmKeys.SetKey( Index, value );
			}
		}

		/// <summary>
		/// get the number of keys for each table in the KEYS array item in the database
		/// </summary>
		/// <include file='XMLInclude.xml' path='//Indexer/ints/getter[@name="keys"]/*' />
		public int Count
		{
			get
			{
				// The COM count is one less than the number of keys, so 1 is added; e.g. COM count
				// 5 gives 6 keys.
				return CRMWrapper.ICrmKeys.Count + 1; //get the number of keys in the list
				//the comobject keys.Count returns an array with 0 based items which is 1 item less than the actual number of keys in the database
			}
		}

		/// <include file="XMLInclude.xml" path='//GetKeys/methods/getter[@name="keys"]/*' />
		public int GetKey( string tableName )
		{
			return CRMWrapper.ICrmKeys.GetKey( tableName );
		}

		/// <include file="XMLInclude.xml" path='//GetKeys/methods/getter[@name="keys"]/*' />
		public int GetKey( int KeyId )
		{
			return CRMWrapper.ICrmKeys.GetKey( KeyId );
		}

		/// <include file="XMLInclude.xml" path='//Setkeys/methods/setter[@name="keys"]/*' />
		public bool SetKey( string tableName, int keyValue )
		{
			int internalKey = this.GetKey( tableName );

			// -1 means the table has no key, so nothing is written and false is returned.
			if( internalKey != -1 )
			{
				CRMWrapper.ICrmKeys.SetKey( tableName, keyValue );
				return true;
			}
			else
				return false;
		}

		/// <include file="XMLInclude.xml" path='//Setkeys/methods/setter[@name="keys"]/*' />
		public bool SetKey( int keyId, int keyValue )
		{
			// Checked against Count, not the raw COM count, so the last index reported by Count is
			// accepted.
			if( keyId >= 0 && keyId < this.Count )
			{
				CRMWrapper.ICrmKeys.SetKey( keyId, keyValue );
				return true;
			}
			else
				return false;
		}

	}
}
