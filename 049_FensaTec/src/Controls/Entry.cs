using System;
using FensaTec.Wrapper;
using Sage;

namespace FensaTec.Controls
{
	/// <summary>
	/// All entries used on datapages are all based on this class
	/// </summary>
	/// <remarks>
	/// It contains wrappers for the ieWareEntry and IeWareEntryEx object
	/// see the ieWareEntry doc for more information
	/// </remarks>
	public class Entry
	{
		protected ICrmEntry iBaseEntry;


		/// <summary>Construct a new entry, attach a Name to the entry</summary>
		/// <param name="fieldName">The name of the field in the underlying datasource that this entry represents</param>
		public Entry( string fieldName )
		{
			// The entry owns its COM object, which the finalizer releases.
			iBaseEntry = FensaTec.Wrapper.CRMWrapper.CreateEntry( fieldName );
		}

		/// <summary>Construct a new entry, attach a Name and a validation type to the entry</summary>
		/// <param name="fieldName">The name of the field in the underlying datasource that this entry represents</param>
		/// <param name="type">The type of entry</param>
		protected Entry( string fieldName, EntryTypes type )
		{
			iBaseEntry = CRMWrapper.CreateEntryType( fieldName, type );
		}

		/// <summary>
		/// constructor for an entry that already exists
		/// </summary>
		/// <param name="entry">ieWareEntry based object</param>
		internal Entry( ICrmEntry entry )
		{
			// Takes over the passed entry, which the finalizer will release.
			iBaseEntry = entry;
		}

		/// <summary>Destructor</summary>
		~Entry()
		{
			// Errors are only logged, since an exception escaping a finalizer ends the process.
			try
			{
				if( iBaseEntry != null )
					if (System.Runtime.InteropServices.Marshal.IsComObject(iBaseEntry)) System.Runtime.InteropServices.Marshal.ReleaseComObject( iBaseEntry );
			}
			catch( Exception ex )
			{
				CRMWrapper.LogDotNetErrorMessage( "Entry", "Destructor", ex.Message );
			}
		}

		/// <summary> Caption.</summary>
		/// <value>Gets or sets the caption of the entry.</value>
		public string Caption
		{
			get
			{
				return iBaseEntry.Caption;
			}
			set
			{
				iBaseEntry.Caption = value;
			}
		}

		/// <summary>CaptionFamily.</summary>
		/// <value>The caption family associated with this entry.</value>
		public string CaptionFamily
		{
			get
			{
				return iBaseEntry.CaptionFamily;
			}
			set
			{
				iBaseEntry.CaptionFamily = value;
			}
		}

		/// <summary>CaptionPos.</summary>
		/// <value>Position of the caption <see cref="CaptionPositions"/>.</value>
		public CaptionPositions CaptionPos
		{
			get
			{
				return ( CaptionPositions ) iBaseEntry.CaptionPos;
			}
			set
			{
				// ToInt16 throws OverflowException for enum values outside the short range.
				iBaseEntry.CaptionPos = System.Convert.ToInt16( value );
			}
		}

		/// <summary>Sets and gets the create script of the entry</summary>
		public string CreateScript
		{
			get
			{
				return iBaseEntry.CreateScript;
			}
			set
			{
				iBaseEntry.CreateScript = value;
			}
		}

		/// <summary>DefaultType.</summary>
		/// <value>Default type for this entry.</value>
		public int DefaultType
		{
			get
			{
				return iBaseEntry.DefaultType;
			}
			set
			{
				iBaseEntry.DefaultType = value;
			}
		}

		/// <summary>DefaultValue.</summary>
		/// <value>Default value for this entry.</value>
		public string DefaultValue
		{
			get
			{
				return iBaseEntry.DefaultValue;
			}
			set
			{
				iBaseEntry.DefaultValue = value;
			}
		}

		/// <summary>Gets the type of entry</summary>
		public EntryTypes EntryType
		{
			get
			{
				return ( EntryTypes ) iBaseEntry.EntryType;
			}
		}

		/// <summary>Height.</summary>
		/// <value>Height of the entry.</value>
		public int Height
		{
			get
			{
				return iBaseEntry.Height;
			}
			set
			{
				iBaseEntry.Height = value;
			}
		}

		/// <summary>Hidden.</summary>
		/// <value>True if hidden</value>
		/// <remarks>Based on IeWareEntryEx</remarks>
		public bool Hidden
		{
			get
			{
				return iBaseEntry.Hidden;
			}
			set
			{
				iBaseEntry.Hidden = value;
			}
		}

		/// <summary>JumpAction.</summary>
		/// <value>Jump action.</value>
		public int JumpAction
		{
			get
			{
				return iBaseEntry.JumpAction;
			}
			set
			{
				iBaseEntry.JumpAction = value;
			}
		}

		/// <summary>JumpCustomPage.</summary>
		/// <value>Jump custom page.</value>
		public string JumpCustomPage
		{
			get
			{
				return iBaseEntry.JumpCustomPage;
			}
			set
			{
				iBaseEntry.JumpCustomPage = value;
			}
		}

		/// <summary>JumpEntity.</summary>
		/// <value>Jump Entity.</value>
		[Obsolete( "Property not used on CRM anymore" )]
		public string JumpEntity
		{
			get
			{
				return iBaseEntry.JumpEntity;
			}
			set
			{
				iBaseEntry.JumpEntity = value;
			}
		}

		/// <summary>JumpKey.</summary>
		/// <value>Jump key.</value>
		public int JumpKey
		{
			get
			{
				return iBaseEntry.JumpKey;
			}
			set
			{
				iBaseEntry.JumpKey = value;
			}
		}

		/// <summary>MaxLength.</summary>
		/// <value>The Max length.</value>
		public int MaxLength
		{
			get
			{
				return iBaseEntry.MaxLength;
			}
			set
			{
				iBaseEntry.MaxLength = value;
			}
		}

		/// <summary>
		/// Gets(readonly) the name of the entry
		/// </summary>
		public string Name
		{
			get
			{
				return iBaseEntry.Name;
			}
		}

		/// <summary>NewLine.</summary>
		/// <value>True if the entry must be shown on a different line.</value>
		public bool NewLine
		{
			get
			{
				return iBaseEntry.NewLine;
			}
			set
			{
				iBaseEntry.NewLine = value;
			}
		}

		/// <summary>OnChangeScript.</summary>
		/// <value>Script to be executed when the entry is changed.</value>
		public virtual string OnChangeScript
		{
			get
			{
				return iBaseEntry.OnChangeScript;
			}
			set
			{
				iBaseEntry.OnChangeScript = value;
			}
		}

		/// <summary>True if it is displayed as read only.</summary>
		public bool ReadOnly
		{
			get
			{
				return iBaseEntry.ReadOnly;
			}
			set
			{
				iBaseEntry.ReadOnly = value;
			}
		}

		/// <summary>True if this entry must be entered.</summary>
		public bool Required
		{
			get
			{
				return iBaseEntry.Required;
			}
			set
			{
				iBaseEntry.Required = value;
			}
		}

		/// <summary>Size of the entry.</summary>
		/// <value>Size of the entry.</value>
		public int Size
		{
			get
			{
				return iBaseEntry.Size;
			}
			set
			{
				iBaseEntry.Size = value;
			}
		}

		/// <summary>Sets and gets the Script run when an entry is validated</summary>
		public string ValidateScript
		{
			get
			{
				return iBaseEntry.ValidateScript;
			}
			set
			{
				iBaseEntry.ValidateScript = value;
			}
		}

		/// <summary>Width.</summary>
		/// <value>Width.</value>
		public int Width
		{
			get
			{
				return iBaseEntry.Width;
			}
			set
			{
				iBaseEntry.Width = value;
			}
		}

		/// <summary>
		/// get internal entry object
		/// </summary>
		/// <returns>returns Wrapper.ICrmEntry</returns>
		/// <remarks>This member is for internal use only</remarks>
		internal ICrmEntry getComObject()
		{
			// Returns the live COM object; callers must not release it themselves.
			return iBaseEntry;
		}
	}
}
