/*
 * Extends a member with an icon string, taken either from a constructor argument or from slot 12
 * of the member detail array. Its XML save writes the base member's attribute set under an
 * IconMember node, with ccount fixed at 0 and an added icon attribute. Its static load reads those
 * attributes back in the same order into a 13-slot array, the layout the array constructor
 * consumes. Slots 0 to 11 follow the detail layout the base member uses.
 */
using System;
using System.Data;

using IAEngine.IAEngineEnum;

namespace IAEngine.IAUserSession
{
    public class IAIconMember : IAMember
    {
        private string iconString;

        public IAIconMember(IARoot session, string iconMemberName, string iconIcon) : base(session, iconMemberName)
        {
            this.iconString = iconIcon;
        }

        public IAIconMember(IARoot sender, object[] a) : base(sender, a)
        {
            // A DB null at slot 12 becomes "", so rows without an icon give an empty IconString.
            // An array from _xmlload holds null there for an empty icon, and the cast keeps that
            // null.
            this.iconString = Convert.IsDBNull(a[12]) ? "" : (string)a[12];
        }


        public string IconString
        {
            get
            {
                return this.iconString;
            }
        }


        /// <summary>
        /// The attribute order here must match the read order in _xmlload. The child count is
        /// written as 0 whatever the member holds.
        /// </summary>
        internal void _xmlsave(IAXmlWriter _xmlw)
        {
            _xmlw._node("IconMember");
            _xmlw._attr("sname", "s", ShortName);
            _xmlw._attr("caption", "s", base.Caption);
            _xmlw._attr("uname", "s", _xmlw._macro("member", UniqueName));
            _xmlw._attr("desc", "s", Description);
            _xmlw._attr("lnum", "i", Convert.ToString(LevelNumber));
            _xmlw._attr("mtype", "i", Convert.ToString((int)_theMemberType));
            _xmlw._attr("pname", "s", _theParentName);
            _xmlw._attr("pcount", "i", Convert.ToString(ParentCount));
            _xmlw._attr("lname", "s", myLevelName);
            _xmlw._attr("hname", "s", myHierarchyName);
            _xmlw._attr("dname", "s", myDimensionName);
            _xmlw._attr("ccount", "i", Convert.ToString(0));
            _xmlw._attr("icon", "s", this.iconString);
            _xmlw._end();
        }



        /// <summary>
        /// Reads attributes in the order _xmlsave writes them. Integer attributes go through
        /// Convert.ToInt32. Empty parent, level, hierarchy, dimension and icon values become null.
        /// </summary>
        internal static object[] _xmlload(IAXmlReader _xmlr)
        {
            object[] r = new object[13];

            _xmlr._match("IconMember");
            string _str_val;
            _xmlr._match("sname", "s", out _str_val);
            r[0] = _str_val;
            _xmlr._match("caption", "s", out _str_val);
            r[1] = _str_val;
            _xmlr._match("uname", "s", out _str_val);
            r[2] = _str_val;
            _xmlr._match("desc", "s", out _str_val);
            r[3] = _str_val;
            _xmlr._match("lnum", "i", out _str_val);
            r[4] = Convert.ToInt32(_str_val);
            _xmlr._match("mtype", "i", out _str_val);
            r[5] = Convert.ToInt32(_str_val);
            _xmlr._match("pname", "s", out _str_val);
            r[6] = _str_val.Length > 0 ? _str_val : null;
            _xmlr._match("pcount", "i", out _str_val);
            r[7] = Convert.ToInt32(_str_val);
            _xmlr._match("lname", "s", out _str_val);
            r[8] = _str_val.Length > 0 ? _str_val : null;
            _xmlr._match("hname", "s", out _str_val);
            r[9] = _str_val.Length > 0 ? _str_val : null;
            _xmlr._match("dname", "s", out _str_val);
            r[10] = _str_val.Length > 0 ? _str_val : null;
            _xmlr._match("ccount", "i", out _str_val);
            r[11] = Convert.ToInt32(_str_val);
            _xmlr._match("icon", "s", out _str_val);
            r[12] = _str_val.Length > 0 ? _str_val : null;
            return r;
        }
    }
}
