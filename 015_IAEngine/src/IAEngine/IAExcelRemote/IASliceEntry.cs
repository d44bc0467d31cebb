/*
 * Serializable holder of two key/caption pairs: the d pair is exposed as KeyCaption, the v pair as
 * Value and ValueCaption. Caption getters fall back to the key when no caption is set, and caption
 * setters ignore null.
 */
namespace IAEngine.IAExcelRemote
{
	using System;

	[Serializable]
	public class IASliceEntry
	{
		private string	_d_key;
		private string	_d_caption;
		private string	_v_key;
		private string	_v_caption;
		public string KeyCaption
		{
			get {return _d_caption == null ? _d_key : _d_caption;}
			set {if (value!=null) _d_caption = value;}
		}
		public string Value
		{
			get {return _v_key;}
			set {_v_key = value;}
		}
		public string ValueCaption
		{
			get {return _v_caption == null ? _v_key : _v_caption;}
			set {if (value!=null) _v_caption = value;}
		}
		public IASliceEntry(string d_key,string d_caption,string v_key,string v_caption)
		{
			_d_key = d_key;
			_d_caption = d_caption;
			_v_key = v_key;
			_v_caption = v_caption;
		}
	}
}
