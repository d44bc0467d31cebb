/*
 * Gives access to CRM metadata: parameters, table information, translations, table access checks,
 * and older factory methods for blocks, lists and screens. Calls go to the metadata interface that
 * CRMWrapper holds statically. Host interfaces for tables and screens are wrapped in TableInfo or
 * EntryGroup objects, and null is passed back when the host returns none.
 */
using System;
using FensaTec.Wrapper;
using FensaTec.WebObject;
using FensaTec.Controls;
using FensaTec.Errors;
using FensaTec.Blocks;
using Sage;

namespace FensaTec.Utils
{
    public class Metadata
    {
        internal Metadata()
        {
        }

        /// <summary>
        /// Converts the enum member to its host constant through EnumToConst, which uses the
        /// member's Description attribute when present and otherwise the member name, then looks up
        /// that string.
        /// </summary>
        public string GetParam(ParamNames paramName)
        {
            return GetParam(CRMWrapper.EnumToConst(paramName));
        }

        public string GetParam(string paramName)
        {
            return CRMWrapper.ICrmMetadata.GetParam(paramName);
        }

        /// <summary>
        /// Returns null rather than an empty TableInfo when the host finds no table, so callers
        /// must check before reading its properties.
        /// </summary>
        public TableInfo GetTableInfo(string tableName)
        {
            ICrmTableInfo iTable = CRMWrapper.ICrmMetadata.GetTableInfo(tableName);

            if (iTable != null)
                return new TableInfo(iTable);
      
            return null;
        }

        public TableInfo GetTableInfoFromKey(int KeyIndex)
        {
            ICrmTableInfo iTable = CRMWrapper.ICrmMetadata.GetTableInfoFromKey(KeyIndex);

            if (iTable != null)
            {
                return new TableInfo(iTable);
            }
            return null;
        }

        public string GetTranslation(string family, string code)
        {
            return CRMWrapper.ICrmMetadata.GetTrans(family, code);
        }

        public string GetTranslation(string family, string code, bool nohottranslate)
        {
            return CRMWrapper.ICrmMetadata.GetTrans(family, code, nohottranslate);
        }

        public bool TableAllowed(string ATableName)
        {
            return CRMWrapper.ICrmMetadata.TableAllowed(ATableName);
        }

        [Obsolete("Use: new FensaTecBlock(blockName)")]
        public FensaTecBlock GetBlock(string blockName)
        {
            // Lower-casing makes the match case-insensitive, and the default branch passes the
            // lower-cased name on: "MessageBlock" yields a MessageBlock, while "MyBlock" yields a
            // generic block named "myblock".
            blockName = blockName.ToLower();

            FensaTecBlock block = null;

            switch(blockName)
            {
                // Only this case assigns and breaks to the final return; every other case returns
                // directly, so that return is reached only for a marquee.
                case "marquee":
                    block = new MarqueeBlock();
                    break;

                case "message":
                case "messageblock":
                    return new MessageBlock();

                case "file":
                case "fileblock":
                    return new FileBlock();

                case "graphic":
                case "graphicblock":
                    return new GraphicBlock();

                case "chart":
                case "chartblock":
                    return new ChartGraphicBlock();

                case "pipeline":
                    return new PipelineGraphicBlock();

                case "orgchart":
                    return new OrgGraphicBlock();

                default:
                        return new FensaTecBlock(blockName);
            }            

            return block;
        }

        [Obsolete("Use: new List(listName)")]
        public List GetList(string listName)
        {
            return new List(listName);
        }

        [Obsolete("Use: new EntryGroup(screenName)")]
        public EntryGroup GetScreen()
        {
            // The parameterless form asks the host for a screen with an empty name.
            return GetScreen("");
        }

        [Obsolete("Use: new EntryGroup(screenName)")]
        public EntryGroup GetScreen(string screenName)
        {
            ICrmEntryGroup iScreen = CRMWrapper.GetEntryGroup(screenName);
            
            if (iScreen != null)
                return new EntryGroup(iScreen);

            return null;
        }

    }
}
