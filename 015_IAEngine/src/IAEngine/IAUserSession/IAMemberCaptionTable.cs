/*
 * Keeps one static, process-wide table of caption overrides keyed by member name. SetNewCaption
 * records or removes an override, CaptionOf returns the override or falls back to the given
 * caption, and _xmlsave/_xmlload persist the table. With the NO_CAPTION_TRANSLATE option, saving
 * writes zero entries and loading clears the table afterwards.
 */
using System;
namespace IAEngine.IAUserSession
{
	internal class IAMemberCaptionTable:System.Collections.Hashtable
	{
		internal static IAMemberCaptionTable	_CaptionTable = new IAMemberCaptionTable();
		/// <summary>
		/// Does nothing when the member is null or the caption is unchanged. A null or empty
		/// toCaption removes the override and returns false; true is returned only when an override
		/// is stored. Example: ("m","Old","New") stores "New" and returns true.
		/// </summary>
		internal static bool	SetNewCaption(string aMember, string aCaption, string toCaption)
		{
			if(aMember!=null && aCaption!=toCaption)
			{
				if(toCaption==null || toCaption==string.Empty)
				{
					_CaptionTable.Remove(aMember);
				}
				else
				{
					_CaptionTable[aMember] = toCaption;
					return true;
				}
			}
			return false;
		}
		/// <summary>
		/// A null member or a member with no override returns aCaption unchanged.
		/// </summary>
		internal static string	CaptionOf(string aMember, string aCaption)
		{
			string	newCaption;
			if(aMember==null)
			{
				return aCaption;
			}
			if((newCaption=(string)_CaptionTable[aMember])!=null)
			{
				return newCaption;
			}
			return aCaption;
		}
		internal static void	_xmlsave(IAXmlWriter _xmlw)
		{
			if (IAServiceCore.IAService.IsOptOption("NO_CAPTION_TRANSLATE"))
			{
				_xmlw._node("Captions", "n", "0");
				_xmlw._end();
				return;
			}
			_xmlw._node("Captions","n", Convert.ToString(_CaptionTable.Count));
			foreach(System.Collections.DictionaryEntry	_entry in _CaptionTable)
			{
				_xmlw._attr("M", "k", (string)(_entry.Key), "c", (string)_entry.Value);
			}
			_xmlw._end();
		}
		/// <summary>
		/// Entries are added to the existing table without clearing it first. A missing M element
		/// returns false and keeps the entries read so far. With NO_CAPTION_TRANSLATE, the entries
		/// are still read, then the whole table is cleared, including earlier entries.
		/// </summary>
		internal static bool	_xmlload(IAXmlReader _xmlr, IAErrorBlock _errors)
		{
			string	cnt;
			string	column;
			string	val;
			int		_cnt;

			_xmlr._match("Captions", "n", out cnt);
			for(_cnt = Convert.ToInt32(cnt); _cnt > 0; _cnt--)
			{
				if(!_xmlr._match_multi("M", "k", out column, "c", out val))
					return false;
				_CaptionTable[column] = val;
			}
			if (IAServiceCore.IAService.IsOptOption("NO_CAPTION_TRANSLATE"))
				_CaptionTable.Clear();

			return true;
		}
	}
}
