using System;
using FensaTec.Wrapper;

namespace FensaTec.Errors
{
	public class FensaTecException : System.Exception
	{

		private string _captionCode;
		private string _captionFamily;
		private bool _useTranslation;

		/// <summary>
		/// Constructor for the FensaTecException.
		/// 
		/// </summary>
		/// <param name="message"></param>
		public FensaTecException(string message) : base(message)
		{
			_useTranslation = false;
		}

		public FensaTecException(string message, System.Exception innerException) : base(message, innerException)
		{
			_useTranslation = false;
		}

		/// <summary>
		/// Constructor for the FensaTecException.
		/// 
		/// </summary>
		/// <param name="captionFamily"></param>
		/// <param name="captionCode"></param>
		public FensaTecException(string captionFamily, string captionCode) : this(captionFamily)
		{
			_captionCode = captionCode;
			_captionFamily = captionFamily;
			_useTranslation = true;
		}

		public FensaTecException(string captionFamily, string captionCode, System.Exception innerException) : this(captionFamily, innerException)
		{
			_captionCode = captionCode;
			_captionFamily = captionFamily;
			_useTranslation = true;
		}

		/// <summary>
		/// Sets a code for your own process to capation tranlsation.
		/// </summary>
		public string CaptionCode
		{
			get
			{
				return _captionCode;
			}
			set
			{
				_captionCode = value;
			}
		}
		/// <summary>
		/// Allows you to say the translation system to use your families builting term library.
		/// </summary>
		public string CaptionFamily {
			get {
				return _captionFamily;
			}
			set {
				_captionFamily = value;
			}
		}

		public bool Translation
		{
			get
			{
				return _useTranslation;
			}
			set
			{
				_useTranslation = value;
			}
		}

		// Prototype for CRM interface. CRM Message box will display this.
		private string getMessageTranslated()
		{
			try
			{
				if (this._useTranslation == true)
				{
					// Translation needs both the family and the code to be non-empty; otherwise a
					// generic translated message is used, and the base message if that translation
					// is empty.
					if ((this._captionCode != null) && (this._captionFamily != null) && (this._captionCode != "") && (this._captionFamily != ""))
					{
						return CRMWrapper._metadata.GetTranslation(this._captionFamily,this._captionCode);
					}
					else
					{
						//This message can be passed back to show an out of the blocks error.
						string retval = CRMWrapper._metadata.GetTranslation("DotNetErrors","GenericMessage");
						if (retval == "") retval = base.Message;
						return retval;
					}
				}
				else
				{
					return base.Message;
				}
			}
			catch (System.Exception ex)
			{
				// Any failure during translation gives a plain prefixed message, so reading
				// Message never throws.
				return "CRM Error: " + ex.Message;
			}			
		}

		public override string Message
		{
			get
			{
				return getMessageTranslated();
			}
		}
	}
}
