/*
 * Keeps Analysis Services dimension attributes in step with lists of names, then reprocesses the
 * changed dimensions and cubes. A BIDatabase holds a server and database name. Connect resolves
 * them to a Database object, and every other public method needs that object. Each Set method asks
 * its matching private check whether the dimension's numbered attribute slots differ from the
 * list. If they do, it removes the attribute in every slot, adds one for each non-empty entry,
 * then sends the definition to the server and processes the dimension. UpdateCube pushes and
 * processes a whole cube.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Microsoft.AnalysisServices;

namespace BICubeUpdate
{

    public class BIDatabase
    {
        /// <summary>
        /// Matches any character that is not an ASCII letter, digit or whitespace, so a list entry
        /// such as "Region/Area" becomes the attribute name "Region_Area".
        /// </summary>
        static Regex NonWordCharacterPattern = new Regex("[^a-zA-Z0-9\\s]");

        public string sServerName;
        public string sDatabaseName;

        private Server ValmeVexServer;
        /// <summary>
        /// Set only by Connect. While it is null, the Set methods return false and UpdateCube does
        /// nothing.
        /// </summary>
        private Database ValmeVexDatabase;

        public BIDatabase()
        {
        }

        public BIDatabase(string ServerConnection, string DatabaseName)
        {
            sServerName = ServerConnection;
            sDatabaseName = DatabaseName;
        }

        /// <summary>
        /// Must run before any Set method or UpdateCube. Each call looks the database up again from
        /// the stored server and database names.
        /// </summary>
        public void Connect()
        {
            ValmeVexDatabase = ValmeVex.Server.AnalysisServices.GetDatabaseInstance(sServerName, sDatabaseName);
        }

        //*******************************
        public bool SetAnalysisCodes(string sDimension, string TableName, ArrayList oAnalysisCodes)
        {
            Dimension dim;
            DimensionAttribute oNewDimensionAttribute;
            bool bNeedsRebuild = false;

            if (ValmeVexDatabase == null)
            {
                return bNeedsRebuild;
            }

            dim = ValmeVexDatabase.Dimensions.FindByName(sDimension);
            if (dim == null)
            {
                return bNeedsRebuild;
            }

            // The dimension is rewritten only when the check reports a difference. The result is
            // true only if an attribute was removed or added.
            if (AnalysisCodesChanged(dim, oAnalysisCodes))
            {
                // Removing every slot first means an entry that became empty, or a list that got
                // shorter, leaves no attribute behind.
                for (int i = 0; i < Settings.MAX_ANALYSIS_CODES; i++)
                {
                    oNewDimensionAttribute = dim.Attributes.Find("analysis code" + (i + 1).ToString());
                    if (oNewDimensionAttribute != null)
                    {
                        dim.Attributes.Remove(oNewDimensionAttribute);
                        bNeedsRebuild = true;
                    }
                }

                for (int i = 0; i < Settings.MAX_ANALYSIS_CODES; i++)
                {
                    // Entry i fills slot i+1: attribute ID "Analysis Code{i+1}", key column
                    // "AnalysisCode{i+1}" in TableName. Given ["Region", "", "Rep"], only slots 1
                    // and 3 are created.
                    if ((i < oAnalysisCodes.Count) && (oAnalysisCodes[i].ToString() != ""))
                    {
                        oNewDimensionAttribute = new DimensionAttribute(NonWordCharacterPattern.Replace(oAnalysisCodes[i].ToString(), "_"), "Analysis Code" + (i + 1).ToString());
                        oNewDimensionAttribute.KeyColumns.Add(TableName, "AnalysisCode" + (i + 1).ToString());
                        dim.Attributes.Add(oNewDimensionAttribute);

                        bNeedsRebuild = true;
                    }
                }

                // Update with ExpandFull sends the changed definition, including child objects, to
                // the server. Process then rebuilds the dimension data against the new attributes,
                // so this order must hold.
                if (bNeedsRebuild == true)
                {
                    ValmeVexDatabase.Update(UpdateOptions.ExpandFull);
                    dim.Process();
                }
            }

            return bNeedsRebuild;
        }

        //********************************************************

        public bool SetAnalysisCodeNames(string sDimension, string TableName, ArrayList oAnalysisCodeNames)
        {
            Dimension dim;
            DimensionAttribute oNewDimensionAttribute;
            bool bNeedsRebuild = false;

            if (ValmeVexDatabase == null)
            {
                return bNeedsRebuild;
            }

            dim = ValmeVexDatabase.Dimensions.FindByName(sDimension);
            if (dim == null)
            {
                return bNeedsRebuild;
            }

            // Same remove-then-add rebuild as SetAnalysisCodes, using MAX_ANALYSIS_CODE_NAMES
            // slots with the same "Analysis Code{n}" IDs and "AnalysisCode{n}" key columns.
            if (AnalysisCodeNamesChanged(dim, oAnalysisCodeNames))
            {
                for (int i = 0; i < Settings.MAX_ANALYSIS_CODE_NAMES; i++)
                {
                    oNewDimensionAttribute = dim.Attributes.Find("Analysis Code" + (i + 1).ToString());
                    if (oNewDimensionAttribute != null)
                    {
                        dim.Attributes.Remove(oNewDimensionAttribute);
                        bNeedsRebuild = true;
                    }
                }

                for (int i = 0; i < Settings.MAX_ANALYSIS_CODE_NAMES; i++)
                {
                    // A slot is filled only when the list reaches that index and its entry is
                    // non-empty. Shorter lists leave the later slots without attributes.
                    if ((i < oAnalysisCodeNames.Count) && (oAnalysisCodeNames[i].ToString() != ""))
                    {

                        oNewDimensionAttribute = new DimensionAttribute(NonWordCharacterPattern.Replace(oAnalysisCodeNames[i].ToString(), "_"), "Analysis Code" + (i + 1).ToString());
                        oNewDimensionAttribute.KeyColumns.Add(TableName, "AnalysisCode" + (i + 1).ToString());
                        dim.Attributes.Add(oNewDimensionAttribute);

                        bNeedsRebuild = true;
                    }
                }

                if (bNeedsRebuild == true)
                {
                    ValmeVexDatabase.Update(UpdateOptions.ExpandFull);
                    dim.Process();
                }
            }

            return bNeedsRebuild;
        }

        //********************************************************

        public bool SetSearchCategories(string sDimension, string TableName, ArrayList oSearchCategories)
        {
            Dimension dim;
            DimensionAttribute oNewDimensionAttribute;
            bool bNeedsRebuild = false;

            if (ValmeVexDatabase == null)
            {
                return bNeedsRebuild;
            }

            dim = ValmeVexDatabase.Dimensions.FindByName(sDimension);
            if (dim == null)
            {
                return bNeedsRebuild;
            }

            if (SearchCategoriesChanged(dim, oSearchCategories))
            {
                // Search categories use "Search Category Value{n}" IDs and
                // "SearchCategoryValue{n}" key columns, for up to MAX_SEARCH_CATEGORIES slots.
                for (int i = 0; i < Settings.MAX_SEARCH_CATEGORIES; i++)
                {
                    oNewDimensionAttribute = dim.Attributes.Find("Search Category Value" + (i + 1).ToString());
                    if (oNewDimensionAttribute != null)
                    {
                        dim.Attributes.Remove(oNewDimensionAttribute);
                        bNeedsRebuild = true;
                    }
                }

                for (int i = 0; i < Settings.MAX_SEARCH_CATEGORIES; i++)
                {
                    if ((i < oSearchCategories.Count) && (oSearchCategories[i].ToString() != ""))
                    {
                        oNewDimensionAttribute = new DimensionAttribute(NonWordCharacterPattern.Replace(oSearchCategories[i].ToString(), "_"), "Search Category Value" + (i + 1).ToString());
                        oNewDimensionAttribute.KeyColumns.Add(TableName, "SearchCategoryValue" + (i + 1).ToString());
                        dim.Attributes.Add(oNewDimensionAttribute);

                        bNeedsRebuild = true;
                    }
                }

                if (bNeedsRebuild == true)
                {
                    ValmeVexDatabase.Update(UpdateOptions.ExpandFull);
                    dim.Process();
                }
            }

            return bNeedsRebuild;
        }

        /// <summary>
        /// Compares each slot's attribute Name, or "" when the slot has no attribute, with the list
        /// entry and stops at the first difference. Slots past the end of the list are not
        /// compared, so a short list cannot report a change for them.
        /// </summary>
        private bool AnalysisCodeNamesChanged(Dimension oDimension, ArrayList oSOPAnalysisCodeNames)
        {
            bool bChanged = false;

            for (int i = 0; i < Settings.MAX_ANALYSIS_CODE_NAMES; i++)
            {
                DimensionAttribute oDimensionAttribute = oDimension.Attributes.Find("Analysis Code" + (i + 1).ToString());
                string sAnalysisCodeName;
                if (oDimensionAttribute == null)
                {
                    sAnalysisCodeName = "";
                }
                else
                {
                    sAnalysisCodeName = oDimensionAttribute.Name;
                }
                if ((oSOPAnalysisCodeNames.Count >= i + 1) && (sAnalysisCodeName != oSOPAnalysisCodeNames[i].ToString()))
                {
                    bChanged = true;
                    break;
                }
            }

            return bChanged;
        }
        /// <summary>
        /// Reads oSearchCategories[i] for every slot without checking Count. The list must hold at
        /// least MAX_SEARCH_CATEGORIES entries, or the ArrayList indexer throws.
        /// ReadSearchCategories pads its result to that length.
        /// </summary>
        private bool SearchCategoriesChanged(Dimension oDimension, ArrayList oSearchCategories)
        {
            bool bChanged = false;

            for (int i = 0; i < Settings.MAX_SEARCH_CATEGORIES; i++)
            {
                DimensionAttribute oDimensionAttribute = oDimension.Attributes.Find("Search Category Value" + (i + 1).ToString());
                string sSearchCategory;
                if (oDimensionAttribute == null)
                {
                    sSearchCategory = "";
                }
                else
                {
                    sSearchCategory = oDimensionAttribute.Name;
                }

                if (sSearchCategory != oSearchCategories[i].ToString())
                {
                    bChanged = true;
                    break;
                }
            }

            return bChanged;
        }


        /// <summary>
        /// Same indexing rule as SearchCategoriesChanged. The list needs at least
        /// MAX_ANALYSIS_CODES entries, which the Settings readers provide by padding with empty
        /// strings.
        /// </summary>
        private bool AnalysisCodesChanged(Dimension oDimension, ArrayList oAnalysisCodes)
        {
            bool bChanged = false;

            for (int i = 0; i < Settings.MAX_ANALYSIS_CODES; i++)
            {
                DimensionAttribute oDimensionAttribute = oDimension.Attributes.Find("analysis code" + (i + 1).ToString());
                string sAnalysisCode;
                if (oDimensionAttribute == null)
                {
                    sAnalysisCode = "";
                }
                else
                {
                    sAnalysisCode = oDimensionAttribute.Name;
                }

                if (sAnalysisCode != oAnalysisCodes[i].ToString())
                {
                    bChanged = true;
                    break;
                }
            }

            return bChanged;
        }


        /// <summary>
        /// Update pushes the cube definition before Process refreshes its data. Nothing happens if
        /// Connect found no database or no cube has that name.
        /// </summary>
        public void UpdateCube(string CubeName)
        {
            if (ValmeVexDatabase != null)
            {
                Microsoft.AnalysisServices.Cube oCube = ValmeVexDatabase.Cubes.FindByName(CubeName);
                if (oCube != null)
                {
                    oCube.Update();
                    oCube.Process();
                }
            }
        }
    }
}
