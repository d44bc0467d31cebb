using Sage;
using FensaTec;
using FensaTec.Controls;
using FensaTec.Data;
using FensaTec.HTML;
using FensaTec.UI;
using FensaTec.Utils;
using FensaTec.WebObject;

namespace RelatedEntities
{
	namespace Admin
	{
		/// <summary>
		/// Dropdown whose options are the translations of one caption family; each option's code is
		/// used both as its value and as its text colour.
		/// </summary>
		class EntrySelectColor : UIEntry
		{
			private Mode _mode;
			private string _value;

			//I have introduced these private members, so I can
			//have OptionList render the translations of a certain
			//family, and also have the current value selected.
			private Web Owner;
			private string FamilyName;

			//I needed an alternative default value
			private string _defaultValue = "FFFFFF";

			public EntrySelectColor(Web aOwner, string aFieldName, string aFamilyName)
			: base("SELECT")
			{
				Owner = aOwner;
				FamilyName = aFamilyName;

				AddAttribute("class", "EDIT");
				AddAttribute("name", aFieldName);
				AddAttribute("size", "0");		// render as dropdownlist instead of listbox			
			}

			/// <summary>
			/// Marks the option whose code equals the current Value, so the stored colour shows as
			/// chosen.
			/// </summary>
			private string GetSelected(string value)
			{
				if (value == Value) return "SELECTED";
				else return "";
			}

			/// <summary>
			/// An unset, null or empty value always reads back as "FFFFFF".
			/// </summary>
			public override string Value
			{
				get
				{
					if (_value == null)
						return _defaultValue;
					else
						return _value;
				}
				set
				{
					if (value == null || value == "")
					{
						_value = _defaultValue;
					}
					else
					{
						_value = value;
					}
				}
			}

			public override Mode Mode
			{
				get
				{
					return _mode;
				}
				set
				{
					_mode = value;
				}
			}

			protected override string HtmlBody()
			{
				// Called on every render, so the value attribute follows the latest Value.
				AddAttribute("value", Value);

				System.Text.StringBuilder options = new System.Text.StringBuilder();
				TranslationFamily t = new TranslationFamily(FamilyName);

				// Options appear in the order the family enumerates; if the family has no entries
				// the list is empty.
				foreach (System.Collections.Generic.KeyValuePair<string, string> item in t)
				{
					options.Append
						(
						"<OPTION value=\"" + item.Key + "\" style = \"color:" + item.Key + "\" " + GetSelected(item.Key) + ">" +
						"█ " + item.Value + "</OPTION>"
					);
				}
				return options.ToString();
			}

		}

	}
}
