#region Using Directives

using System;
using System.Collections;
using System.IO;
using System.Text;

#endregion

namespace ValmeVex.Utility
{
    /// <summary>
    /// TerminologyManager uses a given file with terminology defined in it to transform
    /// a given string into another string containing terminology strings known to the user (customer)
    /// </summary>
    public class TerminologyManager
    {
        /// <summary>
        /// Enables or disables the terminology translation.
        /// Is used in the Global Settings for enabling / disabling terminology
        /// </summary>
        public static bool TerminologyEnabled
        {
            get { return _bTerminologyEnabled; }
            set { _bTerminologyEnabled = value; }
        }

        /// <summary>
        /// Null means no terminology is active; every lookup then returns its input unchanged.
        /// </summary>
        private static Hashtable Lookup = null;

        private static bool _bTerminologyEnabled = true;

        #region LoadMessageFile

        /// <summary>
        /// Loads a given file into the local Hashtable
        /// </summary>
        public static void LoadMessageFile(string strTerminologyFilePath)
        {
            try
            {
                Char[] sDel = { '|' };                   // separator for the split method

                // Does the file exist?
                if (File.Exists(strTerminologyFilePath) == false)
                {
                    Lookup = null;
                    return;
                }
                else if (strTerminologyFilePath != null)
                {
                    // Open the file and save it into the Hashtable
                    StreamReader file = new StreamReader(strTerminologyFilePath, Encoding.UTF7);
                    if (file != null)
                    {
                        Lookup = new Hashtable();

                        string line;
                        while ((line = file.ReadLine()) != null)
                        {
                            string[] words = line.Split(sDel);
                            if (words.Length > 2)
                            {
                                // Key = enum(X) + Default Value
                                // Value = User Value
                                Lookup[words[0] + words[1]] = words[2];
                            }
                        }
                    }

                    // Close the file - it is not needed anymore as we have it in the Hashtable now
                    file.Close();
                    if (Lookup != null)
                    {
                        if (Lookup.Count == 0)
                        {
                            Lookup = null;
                        }
                    }
                }
            }
            catch
            {
                Lookup = null;
            }
        }
        #endregion

        public enum TextType
        {
            BUTTON = 1,
            LABEL = 2,
            TOOLTIP = 3,
            FORMCAPTION = 4,
            MESSAGE = 5,
            MENUITEM = 6,
            CUBESTRINGS = 7,
            LISTITEM = 8,
        };


        /// <summary>
        /// Translates a given string using a specific text type (e.g. Label, Message, FormCaption)
        /// into terminology which is easier to understand for the user (customer). It uses the primary key
        /// enum_value+default (value is the terminology which is self-explainatory to the user)
        /// </summary>
        public static string _MSG_(TextType type, string sKey)
        {
            if (Lookup == null || !TerminologyEnabled)
            {
                return sKey;
            }

            // This yields the numeric enum value, e.g. LABEL gives 2, matching the first field of
            // the file.
            int nChoice = (int)Enum.Parse(typeof(TextType), type.ToString());
            string strLookupKey = nChoice + sKey;
            string strValue = (string)Lookup[strLookupKey];

            // An empty replacement falls back to the original text.
            if ((strValue == null) || (strValue.Length <= 0))
            {

                return sKey;
            }

            return strValue;
        }
    }
}
