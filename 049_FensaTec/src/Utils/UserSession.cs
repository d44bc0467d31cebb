/*
 * Presents the current CRM user's session: preferences, identity, teams, permission checks and
 * per-session state objects. Every member reads or writes through the user session interface that
 * CRMWrapper holds statically, so values reflect the session loaded for the current request. Only
 * the team list is kept locally once it has been read.
 */
using System;
using System.Collections.Generic;
using Sage;


namespace FensaTec.Utils
{
    public class UserSession
    {
        /// <summary>
        /// Cache of team names, filled on the first read of Teams; it stays null until then.
        /// </summary>
        private List<String> _teams;

        internal UserSession()
        {
        }

        /// <summary>
        /// The enum form maps the option to its host preference key through EnumToConst, so members
        /// with a Description attribute use that text as the key; the string form takes the key as
        /// given.
        /// </summary>
        public string this[UserOptions fieldName]
        {
            get { return Wrapper.CRMWrapper.ICrmUserSession.get_Preference(Wrapper.CRMWrapper.EnumToConst(fieldName)); }
            set { Wrapper.CRMWrapper.ICrmUserSession.set_Preference(Wrapper.CRMWrapper.EnumToConst(fieldName), value); }
        }

        public string this[string fieldName]
        {
            get { return Wrapper.CRMWrapper.ICrmUserSession.get_Preference(fieldName); }
            set { Wrapper.CRMWrapper.ICrmUserSession.set_Preference(fieldName, value); }
        }

        public string UserEmailAddress { get { return Wrapper.CRMWrapper.ICrmUserSession.EmailAddress; } }

        public string Logon { get { return Wrapper.CRMWrapper.ICrmUserSession.Logon; } }

        public int TeamId { get { return Wrapper.CRMWrapper.ICrmUserSession.ChannelId; } }

        public string TeamName { get { return Wrapper.CRMWrapper.ICrmUserSession.ChannelName; } }

        public List<String> Teams
        {
            get
            {
                // The list is built once per UserSession instance from the host's count and
                // indexed lookups, so later team changes in the session are not seen. The same
                // list object is returned every time, so a caller who modifies it changes the
                // cached copy.
                if (_teams == null)
                {
                    int count = Wrapper.CRMWrapper.ICrmUserSession.GetTeamCount();
                    _teams = new List<string>(count);

                    for (int i = 0; i < count; i++)
                        _teams.Add(Wrapper.CRMWrapper.ICrmUserSession.GetTeam(i));
                }
                return _teams;
            }
        }

        public double TerritoryId { get { return Wrapper.CRMWrapper.ICrmUserSession.Territory; } }

        public string UserLanguage { get { return Wrapper.CRMWrapper.ICrmUserSession.Language; } }

        public string UserName { get { return Wrapper.CRMWrapper.ICrmUserSession.UserName; } }

        public string UserPhone { get { return Wrapper.CRMWrapper.ICrmUserSession.PhoneNumber; } }

        public int UserId { get { return Wrapper.CRMWrapper.ICrmUserSession.UserId; } }

        public bool HasRights(PermissionType perType, string tableName)
        {
            // The permission type is passed as its numeric value narrowed by Convert.ToInt16,
            // which throws OverflowException for a value outside the Int16 range.
            return Wrapper.CRMWrapper.ICrmUserSession.HasRights(Convert.ToInt16(perType), tableName);
        }

        public bool IsAdmin()
        {
            return Wrapper.CRMWrapper.ICrmUserSession.IsAdmin();
        }

        public bool IsInRange(PermissionType perType, string tableName, int territoryId, int userId, int teamId, int createdByUserId)
        {
            return Wrapper.CRMWrapper.ICrmUserSession.IsInRange(Convert.ToInt16(perType), tableName, territoryId, userId, teamId, createdByUserId);
        }

        public bool IsInfoAdmin()
        {
            return Wrapper.CRMWrapper.ICrmUserSession.IsInfoAdmin();
        }

        public bool HasInfoAdminRight(InfoAdminRights infoAdminRight)
        {
            return Wrapper.CRMWrapper.ICrmUserSession.HasInfoAdminRight(Wrapper.CRMWrapper.EnumToConst(infoAdminRight));
        }

        public string VirtualImgPath()
        {
            return Wrapper.CRMWrapper.ICrmUserSession.VirtualImgPath;
        }

        /// <summary>
        /// Stores any object under the key in the host's session state; SessionRead reads that same
        /// host state by key.
        /// </summary>
        public void SessionWrite(string key, object value)
        {
            Wrapper.CRMWrapper.ICrmUserSession.set_StateObject(key, value);
        }

        public object SessionRead(string key)
        {
            return Wrapper.CRMWrapper.ICrmUserSession.get_StateObject(key);
        }

    }
}
