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
                    StreamReader file = new StreamReader(strTerminologyFilePath, Encoding.UTF8);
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
            Message = 5,
            MENUITEM = 6,
            CUBESTRINGS = 7,
            LISTITEM = 8,
            // The names the callers use; VB ignores case, so each name is held in one spelling.
            ADDMEMBER = 9,
            APPLICATION = 10,
            APPLICATIONLOG = 11,
            BASIC = 12,
            BLANK = 13,
            CAP = 14,
            CAPTION = 15,
            captions = 16,
            Captura_Form = 17,
            Captura_Menu = 18,
            Captura_Message = 19,
            Captura_Table = 20,
            Core = 21,
            Critical = 22,
            e_S_Message = 23,
            e_S_Title = 24,
            eCaption = 25,
            eProgresMsg = 26,
            Error = 27,
            errors = 28,
            Escaped = 29,
            Exception = 30,
            FORMS_ = 31,
            Gen = 32,
            General = 33,
            information = 34,
            Instruction = 35,
            LABELS_ = 36,
            LabelText = 37,
            MENU = 38,
            MENU_TEXT = 39,
            MenuButton = 40,
            MSG = 41,
            MSG_ = 42,
            MSG_BOX_CAPTION = 43,
            MSG_BOX_TEXT = 44,
            NCP = 45,
            NO_TRANSLATION = 46,
            Other = 47,
            QA = 48,
            realText = 49,
            tButton = 50,
            TextPrompt = 51,
            tFormTitle = 52,
            Tip = 53,
            TITLE = 54,
            tLabel = 55,
            ToolTipText = 56,
            translatedText = 57,
            TT4_ERROR = 58,
            TT5_MESSAGE = 59,
            TT6_CAPTION = 60,
            UnEscaped = 61,
            Window = 62,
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
