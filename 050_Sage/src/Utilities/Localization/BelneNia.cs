/*
 * Holds the process-wide translation lookup. Initialise builds a fresh instance, reads Outlook's
 * UI language id, loads the matching small table of Outlook object model names, and then marks the
 * class ready; Instance throws MJ998 until that has completed. GetOOMTrans looks a name up in that
 * table, while GetTrans hands the caption code to the plugin passed to Initialise.
 */
using System.Collections.Generic;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.Outlook;
using Sage.ExceptionHandling;
using Sage.CrmOtlPlugin;

namespace Sage.Utilities.Localization
{
    public class BelneNia
    {
        private Dictionary<string, string> fOOMTranslations;
        private Dictionary<string, string> fTranslations;
        private CrmDelphiPlugin fDelphiPlugin;

        /// <summary>
        /// This flag is static, so the private constructor resetting it to false affects the whole
        /// class. During a call to Initialise, and after one that fails partway, Instance throws
        /// even if an earlier call succeeded.
        /// </summary>
        private static bool Initialised;
        private static volatile BelneNia fBelneNia=null;

        private BelneNia()
        {
            Initialised = false;
            fOOMTranslations = new Dictionary<string, string>();
            fTranslations = new Dictionary<string, string>();
        }

        public static BelneNia Instance()
        {
            if (!Initialised) throw new SageAdvException("Call Initialise first", "MJ998", SageExceptionImportanceLevel.ilMajorError, false);
            return fBelneNia;
        }

        /// <summary>
        /// Each call replaces the previous instance. aLogger and aOutlook are used straight away,
        /// so they must not be null; aDelphiPlugin is only stored here and used later by GetTrans.
        /// </summary>
        public static void Initialise(SageLogger aLogger, string aLanguageCode, CrmDelphiPlugin aDelphiPlugin, Microsoft.Office.Interop.Outlook.Application aOutlook)
        {
            aLogger.Log("MJ1000", string.Format("Initialising BelneNia: user language code={0}",aLanguageCode));
            int olLang;
            fBelneNia = new BelneNia();
            fBelneNia.fDelphiPlugin = aDelphiPlugin;

            olLang = aOutlook.LanguageSettings.get_LanguageID(MsoAppLanguageID.msoLanguageIDUI);

            aLogger.Log("MJ1001", "Outlook's UI language id:" + olLang);

            // Several language ids share each loader. Any id not listed falls to the default
            // branch, whose table is empty, so every lookup then returns its key unchanged.
            switch (olLang)
            {
                case 1031:
                case 2055:
                case 3079:
                case 4103:
                case 5127:
                    {
                        aLogger.Log("MJ1002", "Loading German OOM translations");
                        fBelneNia.LoadOOM_German();
                        break;
                    }
                case 1041:
                    {
                        aLogger.Log("MJ1213", "Loading Japanese OOM translations");
                        fBelneNia.LoadOOM_Japan();
                        break;
                    }
                case 1042:
                    {
                        aLogger.Log("MJ1213", "Loading Korean OOM translations");
                        fBelneNia.LoadOOM_Korean();
                        break;
                    }
                case 1036:
                case 2060:
                case 3084:
                case 4108:
                case 5132:
                case 6156:
                case 7180:
                case 8204:
                case 9228:
                case 10252:
                case 11276:
                case 12300:
                case 13324:
                case 14348:
                case 15372:
                case 58380:
                    {
                        aLogger.Log("MML131", "Loading French OOM translations");
                        fBelneNia.LoadOOM_French();
                        break;
                    }
                case 2052:
                    {
                        aLogger.Log("MJ1214", "Loading Chinese Simplified OOM translations");
                        fBelneNia.LoadOOM_ChineseSimplified();
                        break;
                    }
                case 1034: //es-ES
                case 2058: //es-MX (Mexican)
                case 3082: //es-ES
                case 4106: //es-GT (Guatemala)
                case 5130: //es-CR (Costa Rica)
                case 6154: //es-PA (Panama)
                case 7178: //es-DO (Dominican Republic)
                case 8202: //es-VE (Venezuela)
                case 9226: //es-CO (Colombia)
                case 10250: //es-PE (Peru)
                case 11274: //es-AR (Argentina)
                case 12298: //es-EC (Ecuador)
                case 13322: //es-CL (Chile)
                case 14346: //es-UY (Uruguay)
                case 15370: //es-PY (Paraguay)
                case 16394: //es-BO (Bolivia)
                case 17418: //es-SV (El Salvador)
                case 18442: //es-HN (Honduras)
                case 19466: //es-NI (Nicaragua)
                case 20490: //es-PR (Puerto Rico)
                    {
                        aLogger.Log("MJ1226", "Loading Spanish OOM translations");
                        fBelneNia.LoadOOM_Spanish();
                        break;
                    }

                case 1043://"nl-NL"
                case 2067://"nl-BE"
                    {
                        aLogger.Log("MJ1233", "Loading Dutch OOM translations");
                        fBelneNia.LoadOOM_Dutch();
                        break;
                    }
                default:
                    {
                        aLogger.Log("MJ1003", "Loading English OOM translations");
                        fBelneNia.LoadOOM_English();
                        break;
                    }
            }
            // Set only after a loader has run, so Instance never hands out the half-built instance
            // from this method.
            Initialised = true;
        }

        /// <summary>
        /// Each loader clears the table first, so Add cannot fail on a duplicate key if a loader
        /// runs on a table that already has entries. This one adds nothing, so names pass through
        /// as they are.
        /// </summary>
        private void LoadOOM_English()
        {
            fOOMTranslations.Clear();
        }

        private void LoadOOM_German()
        {
            fOOMTranslations.Clear();
            fOOMTranslations.Add("Categories", "Kategorien");
        }

        private void LoadOOM_ChineseSimplified()
        {
            fOOMTranslations.Clear();
            fOOMTranslations.Add("Categories", "类别");
        }

        private void LoadOOM_Japan()
        {
            fOOMTranslations.Clear();
            fOOMTranslations.Add("Categories", "分類項目");
        }

        private void LoadOOM_Korean()
        {
            fOOMTranslations.Clear();
            fOOMTranslations.Add("Categories", "범주");
        }

        private void LoadOOM_French()
        {
            fOOMTranslations.Clear();
            fOOMTranslations.Add("Categories", "Catégories");
        }

        private void LoadOOM_Spanish()
        {
            fOOMTranslations.Clear();
            fOOMTranslations.Add("Categories", "Categorías");
           
        }
        private void LoadOOM_Dutch()
        {
            fOOMTranslations.Clear();
            fOOMTranslations.Add("Categories", "Categorieën");
        }

        /// <summary>
        /// Returns the translated name when the key is in the table, otherwise the key itself. For
        /// example, after the German load "Categories" maps to its German entry, while any other
        /// code comes back unchanged. Throws MJ998 before Initialise.
        /// </summary>
        public static string GetOOMTrans(string aCaptCode)
        {
            string res = aCaptCode;
            if (Instance().fOOMTranslations.ContainsKey(aCaptCode))
                res = Instance().fOOMTranslations[aCaptCode];
            return res;
        }
        
        /// <summary>
        /// Unlike GetOOMTrans, this has no fallback: the result is whatever the plugin's Translate
        /// returns.
        /// </summary>
        public static string GetTrans(string aCaptCode)
        {
            return Instance().fDelphiPlugin.Translate(aCaptCode);
        }

    }
}
