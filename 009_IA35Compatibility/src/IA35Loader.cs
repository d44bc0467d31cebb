/*
 * Converts an XML query definition in the 3.5 layout into an IACommand bound to a given session,
 * and writes progress lines to an optional log file. createConnDetails walks the document in a
 * fixed order. It reads the subtotal and non-empty-cross-join settings, creates session-scoped
 * named sets and calculated members from DDLObjects, and places the Background dimensions on the
 * filter axis. It then calls setUpDimension for columns and rows and finally switches on
 * subtotals. Named sets are created first so that member sets built later by createMemberSet can
 * refer to them by name, and getElement is how every step descends the XML tree.
 */
using System;
using System.Xml;
using System.IO;
using IAEngine;
using IAEngine.IAUserSession;
using IAEngine.IAEngineEnum;
using IAEngine.IAUserCommand;//command

namespace IA35Compatibility
{
    /// <summary>
    /// Has no fields, so each conversion keeps its state in locals and in the command it builds,
    /// and one instance can serve repeated calls.
    /// </summary>
    public class IA35Loader
    {
        public IA35Loader ()
        {
        }

        /// <summary>
        /// Fills com from theXML for session ses; a logFile that is empty or only whitespace turns
        /// logging off. A Command element under the document element is required, with DDLObjects
        /// and DSH/Axes/Background/Dimensions under it, because those paths are followed without
        /// null checks. Errors while creating a named set or calculated member from a member set
        /// are caught and logged, so one failing DDL entry does not stop the rest of the load.
        /// </summary>
        public void createConnDetails(IASource src, IASession ses, out IACommand com, string theXML, string  logFile)
        {          

            v35DebugMsg(logFile, "Started XML Conversion");
            XmlDocument XDoc = new XmlDocument();
            v35DebugMsg(logFile, "Loading XML");
            XDoc.LoadXml(theXML);
            v35DebugMsg(logFile, "XML Loaded");
            v35DebugMsg(logFile, "new command");
            com = new IACommand();
            v35DebugMsg(logFile, "Setting session");
            // The session is attached before any axis work, since setUpDimension builds its member
            // sets through com.Session.
            com.Session = ses;
            
            
            XmlNode topCmd;
            XmlNode topNod;
            XmlNode topDDL;
            XmlNode node;
            

            v35DebugMsg(logFile, "looking for subtotals");
            // SubtotalType is read from a child element of Command that carries an attribute of
            // the same name; when that element is absent, theSubtotals stays null and no subtotals
            // are switched on at the end.
            topCmd = getElement(XDoc.DocumentElement, "Command", 1);
            topNod = getElement(topCmd, "SubtotalType", 1);
            string theSubtotals = null;
            if (topNod!=null) {theSubtotals = topNod.Attributes["SubtotalType"].Value;}
            if (theSubtotals != null)
            { v35DebugMsg(logFile, "Subtotals are " + theSubtotals); }
            else
            { v35DebugMsg(logFile, "Subtotals are null"); };

            
            
            v35DebugMsg(logFile, "looking for Non empty cross join");
            topCmd = getElement(XDoc.DocumentElement, "Command", 1);
            // The flag comes from the NonEmptyCrossJoin attribute of DSH and is compared without
            // regard to case, so "yes" and "YES" both give true. A missing attribute is caught and
            // leaves the flag false.
            topNod = getElement(topCmd, "DSH", 1);
            IAMemberSet ms;
            bool nonEmptyXJ = false;
            if (topNod != null)
            {
                string isNonEmpty;
                try { isNonEmpty = topNod.Attributes["NonEmptyCrossJoin"].Value; } catch { isNonEmpty = null; }; 
                if (isNonEmpty != null)
                {
                    if (isNonEmpty.ToUpper()=="YES")
                    {
                        nonEmptyXJ = true;
                    }
                }
            }
            v35DebugMsg(logFile, "nonEmptyXJ is " + nonEmptyXJ.ToString());

          
            
            v35DebugMsg(logFile, "Loading Calculated Members and named sets"); 
            topCmd = getElement(XDoc.DocumentElement, "Command", 1);
            // DDL objects are handled before any axis, because createMemberSet resolves NamedSet
            // references through ses.NamedSets, which holds the sets created here. Children named
            // neither NamedSet nor CalculatedMember are passed over.
            topCmd = getElement(topCmd, "DDLObjects", 1);
            int ct;
            // ct is shared by every loop in this method and is reset at the start of each one.
            for (ct = 0; ct < topCmd.ChildNodes.Count; ct++)
            {
                topDDL = topCmd.ChildNodes[ct];

                if (topDDL.Name == "NamedSet")
                { 
                    v35DebugMsg(logFile, "NamedSet Found");
                    string nsName = topDDL.Attributes["Name"].Value;
                    string nsCap = topDDL.Attributes["Caption"].Value;
                    // Rewrites key-style references into name-style ones, e.g.
                    // "[Product].&[Bikes]" becomes "[Product].[Bikes]"; every occurrence of "].&"
                    // in the name is replaced.
                    nsName = nsName.Replace("].&", "].");
                    node = getElement(topDDL, "MemberSet", 1);
                    IANamedSet ns;
                    // With a MemberSet child, the named set is built from the members that
                    // resolve. Without one, it is built from the text of the MDX attribute.
                    if (node != null)
                    {
                       
                        ms = createMemberSet(ses, node, logFile);
                        if (ms != null)
                        {
                            // An empty set is only logged, so no named set is created under nsName
                            // by this entry.
                            if (ms.Count > 0)
                            {
                                try
                                {
                                    ns = ses.NamedSets.CreateNamedSetFromSet(nsCap, ms, IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION, nsName, null);
                                    // DimensionNames is taken from the dimension of the first
                                    // member, which is why the set must hold at least one member.
                                    ns.DimensionNames = ms[0].Dimension.Name;
                                    v35DebugMsg(logFile, "Set OK " + ns.Name);
                                }
                                catch (Exception x)
                                {
                                    v35DebugMsg(logFile, "NS Exception on create " + x.Message);
                                }
                            }
                            else
                            {
                                v35DebugMsg(logFile, "NS Set contains no members");
                            }
                        }
                        else
                        {
                            v35DebugMsg(logFile, "NS Set is null");
                        }
                    }
                    else
                    {
                        string theMDX = topDDL.Attributes["MDX"].Value;
                        // Creation from the MDX string sits outside the try, so an exception here
                        // is not caught in this method; only the dimension lookup below is
                        // guarded.
                        ns = ses.NamedSets.CreateNamedSetFromString(nsCap, theMDX, IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION, nsName, null);
                        try
                        {
                            // The MDX is evaluated again as a member set only to learn the
                            // dimension of its first member; an empty result or a failed parse is
                            // logged and DimensionNames is not set.
                            ms = ses.CreateMemberSetFromString(theMDX);
                            ns.DimensionNames = ms[0].Dimension.Name;
                        }
                        catch (Exception y)
                        {
                            v35DebugMsg(logFile, "NS Set contains no members"+y.Message);
                        }
                    }
                    v35DebugMsg(logFile, "NS Name " + nsName);
                    v35DebugMsg(logFile, "NS Caption " + nsCap);
                    v35DebugMsg(logFile, "End of NamedSet");
                }

                if (topDDL.Name == "CalculatedMember")
                { 
                    v35DebugMsg(logFile, "CalculatedMember Found");
                    //create calced member
                    string theType = topDDL.Attributes["DDLExpressionType"].Value;
                    string memName = topDDL.Attributes["Name"].Value;
                    // Keeps only the last bracketed part of the name. For "[Measures].[Margin]",
                    // LastIndexOf(".[") points at the dot, adding 1 gives "[Margin]", and trimming
                    // the brackets leaves "Margin". A name without ".[" gives -1 + 1 = 0, so the
                    // whole name is kept and only its outer brackets are trimmed.
                    memName = memName.Substring(memName.LastIndexOf(".[") + 1);
                    memName = memName.Trim(new Char[] { '[', ']' });
                    string theCap = topDDL.Attributes["Caption"].Value;
                    // SolveOrder is optional and defaults to 0; when it is present, it must parse
                    // as an integer.
                    XmlAttribute theSolv = topDDL.Attributes["SolveOrder"];
                    int theSolveOrder;
                    if (theSolv != null)
                    {
                        theSolveOrder = Convert.ToInt32(theSolv.Value);
                    }
                    else
                    {
                        theSolveOrder = 0;
                    }
                    v35DebugMsg(logFile, "CM Name " + memName);
                    v35DebugMsg(logFile, "CM Caption " + theCap);
                    v35DebugMsg(logFile, "CM Type " + theType);
                    v35DebugMsg(logFile, "CM Solve Order " + theSolveOrder.ToString());

                    // Two expression types are handled: SET sums a member set, and MDX uses the
                    // given text as is. Any other DDLExpressionType creates nothing and shows only
                    // in the log lines above.
                    if (theType.ToUpper() == "SET")
                    {
                        v35DebugMsg(logFile, "CM Type SET");
                        // The Dimension child is required for both types, because its name indexes
                        // ses.Dimensions when the member is created.
                        node = getElement(topDDL, "Dimension", 1);
                        string theDimName = node.Attributes["Name"].Value;
                        v35DebugMsg(logFile, "CM Dimension is " + theDimName);

                        // An optional Member child names the parent, which is looked up in the
                        // schema; with no such child, pMem stays null and null is passed as the
                        // parent.
                        node = getElement(topDDL, "Member", 1);
                        string pName = "";
                        IAMember pMem;
                        if (node != null)
                        {
                            pName = node.Attributes["Name"].Value;
                            v35DebugMsg(logFile, "CM PName is " + pName);
                            pMem = ses.FindSchemaMemberByName(pName);
                        }
                        else
                        {
                            pMem = null;
                        }
                        // The "not found" marker is logged only when no Member child was given, so
                        // pName stays empty; a named parent that fails to resolve logs just "pMem
                        // is null".
                        if (pMem == null)
                        {
                            v35DebugMsg(logFile, "CM pMem is null");
                            if (pName == "")
                            {
                                v35DebugMsg(logFile, "** PMEM NOT FOUND **");
                            }
                        }
                        else
                        {
                            v35DebugMsg(logFile, "CM pMem is " + pMem.Name);
                        }


                        v35DebugMsg(logFile, "Creating set");
                        node = getElement(topDDL, "MemberSet", 1);
                        ms = createMemberSet(ses, node, logFile);
                        
                        if (ms != null)
                        {
                            if (ms.Count > 0)
                            {
                                // The formula is "SUM(" followed by the set's own MDX expression
                                // and ")", so a set of several members yields one member that adds
                                // them up.
                                string theMDX = "SUM(" + ms.MDXExpression + ")";
                                try
                                {
                                    IACalcMember theCalcMem;
                                    // The member is created in session scope under the short
                                    // memName and the caption theCap; an error is logged and the
                                    // loop moves on to the next DDL object.
                                    theCalcMem = ses.CalcMembers.CreateCalcMemberFromString(ses.Dimensions[theDimName], pMem, theCap, theMDX, "", theSolveOrder, IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION, true, memName, null);
                                    v35DebugMsg(logFile, "CM Calc Mem OK " + theCalcMem.Name);
                                }
                                catch (Exception x)
                                {
                                    v35DebugMsg(logFile, "Exception on create " + x.Message);
                                }
                            }
                            else
                            {
                                v35DebugMsg(logFile, "CM Set contains no members");
                            }
                        }
                        else
                        {
                            v35DebugMsg(logFile, "CM Set is null");
                        }
                    }

                    // Uses the same parent lookup as the SET branch, but passes the MDX attribute
                    // through unchanged as the formula, so no member set is built and nothing
                    // checks the text before the session receives it.
                    if (theType.ToUpper() == "MDX")
                    {
                        v35DebugMsg(logFile, "CM Type MDX");
                        string theMDX = topDDL.Attributes["MDX"].Value;
                        node = getElement(topDDL, "Dimension", 1);
                        string theDimName = node.Attributes["Name"].Value;

                        v35DebugMsg(logFile, "CM MDX is " + theMDX);
                        v35DebugMsg(logFile, "CM Dimension is " + theDimName);


                        node = getElement(topDDL, "Member", 1);
                        string pName = "";
                        IAMember pMem;
                        if (node != null)
                        {
                            pName = node.Attributes["Name"].Value;
                            v35DebugMsg(logFile, "CM PName is " + pName);
                            pMem = ses.FindSchemaMemberByName(pName);
                        }
                        else
                        {
                            pMem = null;
                        }
                        if (pMem == null)
                        {
                            v35DebugMsg(logFile, "CM pMem is null");
                            if (pName == "")
                            {
                                v35DebugMsg(logFile, "** PMEM NOT FOUND **");
                            }
                        }
                        else
                        {
                            v35DebugMsg(logFile, "CM pMem is " + pMem.Name);
                        }
                        try
                        {
                            IACalcMember theCalcMem;
                            theCalcMem = ses.CalcMembers.CreateCalcMemberFromString(ses.Dimensions[theDimName], pMem, theCap, theMDX, "", theSolveOrder, IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION, true, memName, null);
                        }
                        catch (Exception x)
                        {
                            v35DebugMsg(logFile, "CM Exception on create " + x.Message);
                        }
                    }
                }
            }


            v35DebugMsg(logFile, "Filter axis");
            // Background dimensions become the filter axis; the path
            // Command/DSH/Axes/Background/Dimensions must exist.
            topCmd = getElement(XDoc.DocumentElement, "Command", 1);
            topCmd = getElement(topCmd, "DSH", 1);
            topCmd = getElement(topCmd, "Axes", 1);
            topCmd = getElement(topCmd, "Background", 1);
            topCmd = getElement(topCmd, "Dimensions", 1);

            for (ct = 0; ct < topCmd.ChildNodes.Count; ct++)
            {
                topDDL = topCmd.ChildNodes[ct];

                if (topDDL.Name == "Dimension")
                {
                    v35DebugMsg(logFile, "found filter dimension");
                    string dimName = topDDL.Attributes["Name"].Value;
                    v35DebugMsg(logFile, "dimName is " + dimName);
                    // The position passed is ct, the index among all children of Dimensions, so
                    // any child that is not a Dimension shifts the positions of the later
                    // dimensions.
                    com.MoveDimension(dimName, IAAxisConstants.AXIS_FILTER, ct);
                    

                    node = getElement(topDDL, "MemberSet", 1);

                    ms =createMemberSet(ses, node, logFile);
                  
                    // The selection gets whatever createMemberSet returns, which can be a set with
                    // no members when none of the listed items resolves.
                    if (ms == null)
                    {
                        v35DebugMsg(logFile, "Filter memset is null!");
                    }
                    else
                    {
                        v35DebugMsg(logFile, "Filter memset is defined");
                    }
                    
                    
                    // The selection is fetched after MoveDimension, because it is looked up by
                    // name on the filter axis, where the dimension now sits.
                    IADimSelection ds = com.Axes[IAAxisConstants.AXIS_FILTER].DimSelections[dimName];

                    ds.MemberSet = ms;
                    // A 3.5 definition has no in-query flag: as in query files before version 5,
                    // every selection it fills is in the query.
                    ds.isInQuery = true;
                }
            }
            
            v35DebugMsg(logFile, "setting up columns");
            // Columns and rows go through the same routine; the cross-join flag is set after each
            // call, so it is applied on top of whatever setUpDimension configured.
            setUpDimension(com, XDoc, IAAxisConstants.AXIS_COLUMNS, logFile);
            com.Axes[IAAxisConstants.AXIS_COLUMNS].NonEmptyCrossJoin = nonEmptyXJ;
            v35DebugMsg(logFile, "setting up rows");
            setUpDimension(com, XDoc, IAAxisConstants.AXIS_ROWS, logFile);
            com.Axes[IAAxisConstants.AXIS_ROWS].NonEmptyCrossJoin = nonEmptyXJ;
            
            
            v35DebugMsg(logFile, "applying subtotals");
            // SubtotalType "1" turns on subtotals for every column selection, "2" for every row
            // selection and "3" for both; any other value leaves them all off. This runs after
            // both axes are set up, so the loops cover every dimension just placed there.
            if (theSubtotals != null)
            {
                if (theSubtotals == "2" || theSubtotals == "3")
                {
                    for (ct = 0; ct < com.Axes[IAAxisConstants.AXIS_ROWS].DimSelections.Count; ct++)
                    {
                        com.Axes[IAAxisConstants.AXIS_ROWS].DimSelections[ct].SubtotalOn = true;
                    }
                }
                if (theSubtotals == "1" || theSubtotals == "3")
                {
                    for (ct = 0; ct < com.Axes[IAAxisConstants.AXIS_COLUMNS].DimSelections.Count; ct++)
                    {
                        com.Axes[IAAxisConstants.AXIS_COLUMNS].DimSelections[ct].SubtotalOn = true;
                    }
                }
            }
         
            v35DebugMsg(logFile, "All done in XML loader");
            return;
        }

        //the 35 old->new xml conversion
        private void setUpDimension(IACommand com, XmlDocument x, IAAxisConstants theAx, string logFile)
        {
            
            


            
            
            //other nodes
            XmlNode topCmd;
            XmlNode node;
            XmlNode topNod;
            
            
            
            
            // Configures one axis from Command/DSH/Axes/Columns or Rows: the non-empty flag, then
            // the dimensions with their member sets, then the sort and up to two filters.
            // Attribute values are read first, but the sort and filters are applied only after all
            // dimensions and member sets are in place.
            topCmd = getElement(x.DocumentElement, "Command", 1);
            topCmd = getElement(topCmd, "DSH", 1);
            topCmd = getElement(topCmd, "Axes", 1);

            if (theAx == IAAxisConstants.AXIS_COLUMNS)
            {
                topCmd = getElement(topCmd, "Columns", 1);
                // A missing Columns or Rows element is only logged, but the attribute reads that
                // follow still use topCmd, so the element is required.
                if (topCmd == null)
                {
                    v35DebugMsg(logFile, "** Columns topNod is null **");
                }
                else
                {
                    v35DebugMsg(logFile, "Columns topNod found");
                }
            }
            else
            {
                topCmd = getElement(topCmd, "Rows", 1);
                if (topCmd == null)
                {
                    v35DebugMsg(logFile, "** Rows topNod is null **");
                }
                else
                {
                    v35DebugMsg(logFile, "Rows topNod found");
                }
            }

            // Only the presence of EliminateEmpty matters and its value is never read, so
            // EliminateEmpty="false" still turns non-empty on.
            if (topCmd.Attributes["EliminateEmpty"] != null)
            {
                com.Axes[theAx].SetNonEmpty(true);
                v35DebugMsg(logFile, "Eliminate Empty");
            }
            else
            {
                v35DebugMsg(logFile, "No Eliminate Empty");
            }

            string theSortType = null;
            // SortType is kept as text here and mapped to a sort kind only after the dimensions
            // are placed.
            if (topCmd.Attributes["SortType"] != null)
            {
                theSortType = topCmd.Attributes["SortType"].Value;
                v35DebugMsg(logFile, "sortType is " + theSortType);
            }
            else
            {
                v35DebugMsg(logFile, "Sorttype is null");
            }


            string theFilt1Type = null;
            string theFilt1Eliminate = null;
            double theFilt1Val1 = 0;
            double theFilt1Val2 = 0;
            // When Filter1Type is present, Filter1Val1 and Filter1Val2 must both be present and
            // parse as doubles under the current culture; Filter1Eliminate, like EliminateEmpty,
            // counts only by its presence.
            if (topCmd.Attributes["Filter1Type"] != null)
            {
                theFilt1Type = topCmd.Attributes["Filter1Type"].Value;
                theFilt1Val1 = Convert.ToDouble(topCmd.Attributes["Filter1Val1"].Value);
                theFilt1Val2 = Convert.ToDouble(topCmd.Attributes["Filter1Val2"].Value);
                if (topCmd.Attributes["Filter1Eliminate"] != null)
                {
                    theFilt1Eliminate = topCmd.Attributes["Filter1Eliminate"].Value;
                    v35DebugMsg(logFile, "Filter 1 Eliminate is " + theFilt1Eliminate);
                }
                else
                {
                    v35DebugMsg(logFile, "Filter 1 Eliminate is null");
                }
                v35DebugMsg(logFile, "Filter 1 Type is " + theFilt1Type);
                v35DebugMsg(logFile, "Filter 1 v1 is " + theFilt1Val1.ToString());
                v35DebugMsg(logFile, "Filter 1 v2 is " + theFilt1Val2.ToString());

            }

            string theFilt2Type = null;
            string theFilt2Eliminate = null;
            double theFilt2Val1 = 0;
            double theFilt2Val2 = 0;
            // Filter 2 follows the same rules, using the Filter2 attribute names.
            if (topCmd.Attributes["Filter2Type"] != null)
            {
                theFilt2Type = topCmd.Attributes["Filter2Type"].Value;
                theFilt2Val1 = Convert.ToDouble(topCmd.Attributes["Filter2Val1"].Value);
                theFilt2Val2 = Convert.ToDouble(topCmd.Attributes["Filter2Val2"].Value);
                if (topCmd.Attributes["Filter2Eliminate"] != null)
                {
                    theFilt2Eliminate = topCmd.Attributes["Filter2Eliminate"].Value;
                    v35DebugMsg(logFile, "Filter 2 Eliminate is " + theFilt2Eliminate);
                }
                else
                {
                    v35DebugMsg(logFile, "Filter 2 Eliminate is null");
                }
                v35DebugMsg(logFile, "Filter 2 Type is " + theFilt2Type);
                v35DebugMsg(logFile, "Filter 2 v1 is " + theFilt2Val1.ToString());
                v35DebugMsg(logFile, "Filter 2 v2 is " + theFilt2Val2.ToString());
            }
    
            
            //get dimensions
            XmlNode dims;
            int i;
            v35DebugMsg(logFile, "getting dimensions");
            // Each Dimension child is moved to this axis at position i, the index among all
            // children of Dimensions. A failed move is logged, and the member set is still
            // assigned to the selection found by the dimension's name.
            dims = getElement(topCmd, "Dimensions", 1);
            for (i = 0; i < dims.ChildNodes.Count; i++)
            {
                node = dims.ChildNodes[i];
                if (node.Name == "Dimension")
                {
                    v35DebugMsg(logFile, "found dimension");
                    string theDimName = node.Attributes["Name"].Value;
                    v35DebugMsg(logFile, "Name is " + theDimName);
                    try
                    {
                        com.MoveDimension(theDimName, theAx, i);
                    }
                    catch (Exception myException) { v35DebugMsg(logFile, "Exception on move dimension " + myException.Message); }


                    topNod = getElement(node, "MemberSet", 1);
                    v35DebugMsg(logFile, "creating memset");
                    IAMemberSet theMemSet = createMemberSet(com.Session, topNod, logFile);
                    // An empty member set is still assigned, and the dimension is marked as in the
                    // query, as on the filter axis.
                    if (theMemSet == null)
                    {
                        v35DebugMsg(logFile, "MemSet is null");
                    }
                    else if (!theMemSet.HasContent)
                    {
                        v35DebugMsg(logFile, "Memset contains no members");
                    }
                    else
                    {
                        v35DebugMsg(logFile, "Memset is defined");
                    }
                    com.Axes[theAx].DimSelections[theDimName].MemberSet = theMemSet;
                    com.Axes[theAx].DimSelections[theDimName].isInQuery = true;
                }
            }

            //sort and filter, now member sets are available
            

            if (theSortType != null)
            {
                v35DebugMsg(logFile, "Setting sort");
                //sort
                IAMemberSet theTuple;
                // The sort tuple is built like any member set from the SortTuple child, and it can
                // be empty when none of its members resolves.
                topNod = getElement(topCmd, "SortTuple", 1);
                theTuple = createMemberSet(com.Session, topNod, logFile);

                if (theTuple == null)
                {
                    v35DebugMsg(logFile, "sort tuple is null");
                }
                else if (!theTuple.HasContent)
                {
                    v35DebugMsg(logFile, "sort tuple contains no members");
                }
                else
                {
                    v35DebugMsg(logFile, "sort tuple is defined");
                }

                // Any SortType text other than the four listed leaves SORTTYPE_NONE, which is
                // still passed to SetSortInfo; an error from that call is logged and ignored.
                IASortTypeConstants theSType = IASortTypeConstants.SORTTYPE_NONE;
                switch (theSortType)
                {
                    case "Ascending":
                        theSType = IASortTypeConstants.SORTTYPE_ASC;
                        v35DebugMsg(logFile, "will set Ascending");
                        break;
                    case "Descending":
                        theSType = IASortTypeConstants.SORTTYPE_DESC;
                        v35DebugMsg(logFile, "will set Descending");
                        break;
                    case "AscWithPeerGrouping":
                        theSType = IASortTypeConstants.SORTTYPE_BASC;
                        v35DebugMsg(logFile, "will set AscWithPeerGrouping");
                        break;
                    case "DescWithPeerGrouping":
                        v35DebugMsg(logFile, "will set DescWithPeerGrouping");
                        theSType = IASortTypeConstants.SORTTYPE_BDESC;
                        break;
                }
                try
                {
                    com.Axes[theAx].SetSortInfo(theSType, theTuple);
                    v35DebugMsg(logFile, "Sort set");
                }
                catch (Exception myException) { v35DebugMsg(logFile, "Exception on set sort " + myException.Message); }


            }
            
            
            
            if (theFilt1Type != null)
            {
                v35DebugMsg(logFile, "Setting filter 1");
                // getFilterType maps the text to a filter kind, and an unknown kind skips this
                // filter without reading any tuple.
                IAFilterTypeConstants theFType = getFilterType(theFilt1Type);
                if (theFType != IAFilterTypeConstants.FILTERTYPE_NONE)
                {
                    // Filter 1 takes the first FilterTuple child of the axis element and filter 2
                    // takes the second, so the filters are matched to tuples by document order.
                    topNod = getElement(topCmd, "FilterTuple", 1);
                    IAMemberSet theTuple = createMemberSet(com.Session, topNod, logFile);
                    if (theTuple == null)
                    {
                        v35DebugMsg(logFile, "filter 1 tuple is null");
                    }
                    else if (!theTuple.HasContent)
                    {
                        v35DebugMsg(logFile, "filter 1 tuple contains no members");
                    }
                    else
                    {
                        v35DebugMsg(logFile, "filter 1 tuple is defined");
                    }
                    v35DebugMsg(logFile, "Setting...");
                    // The eliminate argument is true whenever the Filter1Eliminate attribute was
                    // present, whatever its value.
                    if (theFilt1Eliminate == null)
                    {
                        com.Axes[theAx].SetFilter1Info(theFType, false, theFilt1Val1, theFilt1Val2, theTuple);
                    }
                    else
                    {
                        com.Axes[theAx].SetFilter1Info(theFType, true, theFilt1Val1, theFilt1Val2, theTuple);
                    }
                    v35DebugMsg(logFile, "Filter 1 set");
                }
                else
                {
                    v35DebugMsg(logFile, "filter 1 type is none");
                }
            }
            
            
            
            if (theFilt2Type != null)
            {
                v35DebugMsg(logFile, "Setting filter 2");
                IAFilterTypeConstants theFType = getFilterType(theFilt2Type);
                if (theFType != IAFilterTypeConstants.FILTERTYPE_NONE)
                {
                    // The second FilterTuple is used here; if there is only one, getElement
                    // returns null and that null is passed to createMemberSet.
                    topNod = getElement(topCmd, "FilterTuple", 2);
                    IAMemberSet theTuple = createMemberSet(com.Session, topNod, logFile);
                    if (theTuple == null)
                    {
                        v35DebugMsg(logFile, "filter 2 tuple is null");
                    }
                    else if (!theTuple.HasContent)
                    {
                        v35DebugMsg(logFile, "filter 2 tuple contains no members");
                    }
                    else
                    {
                        v35DebugMsg(logFile, "filter 2 tuple is defined");
                    }
                    v35DebugMsg(logFile, "Setting...");
                    if (theFilt2Eliminate == null)
                    {
                        com.Axes[theAx].SetFilter2Info(theFType, false, theFilt2Val1, theFilt2Val2, theTuple);
                    }
                    else
                    {
                        com.Axes[theAx].SetFilter2Info(theFType, true, theFilt2Val1, theFilt2Val2, theTuple);
                    }
                    v35DebugMsg(logFile, "Filter 2 set");
                }
                else
                {
                    v35DebugMsg(logFile, "filter 2 type is none");
                }
            }

        }

        /// <summary>
        /// Maps a 3.5 filter name to an engine filter type by exact, case-sensitive match; any
        /// other text, e.g. "topcount", gives FILTERTYPE_NONE, which setUpDimension treats as no
        /// filter.
        /// </summary>
        private IAFilterTypeConstants getFilterType(string ft)
        {
            switch (ft)
            {
                case "TopCount":
                    return IAFilterTypeConstants.FILTERTYPE_TOPCOUNT;
                case "BottomCount":
                    return IAFilterTypeConstants.FILTERTYPE_BOTTOMCOUNT;
                case "TopPercent":
                    return IAFilterTypeConstants.FILTERTYPE_TOPPERCENT;
                case "BottomPercent":
                    return IAFilterTypeConstants.FILTERTYPE_BOTTOMPERCENT;
                case "TopSum":
                    return IAFilterTypeConstants.FILTERTYPE_TOPSUM;
                case "BottomSum":
                    return IAFilterTypeConstants.FILTERTYPE_BOTTOMSUM;
                case "AboveInclusive":
                    return IAFilterTypeConstants.FILTERTYPE_ABOVE_INCL;
                case "BelowInclusive":
                    return IAFilterTypeConstants.FILTERTYPE_BELOW_INCL;
                case "BetweenInclusive":
                    return IAFilterTypeConstants.FILTERTYPE_BETWEEN_INCL;
                default:
                    return IAFilterTypeConstants.FILTERTYPE_NONE;
            }
        }

        /// <summary>
        /// Builds a session member set from the children of aNod, handling Member, Descendants and
        /// NamedSet elements in document order and ignoring any others. aNod itself must not be
        /// null. Items that cannot be resolved are logged and skipped, so the result can hold fewer
        /// items than the XML lists, or none at all.
        /// </summary>
        private IAMemberSet createMemberSet(IASession ses, XmlNode aNod, string logFile)
        {
            v35DebugMsg(logFile, "Creating Memberset");
            IAMemberSet rms = ses.CreateMemberSet();
            int i;
            XmlNode  mNod;
            for (i = 0; i < aNod.ChildNodes.Count; i++)
            {
                mNod = aNod.ChildNodes[i];
                if (mNod.Name == "Member")
                {
                    v35DebugMsg(logFile, "Node is Member");
                    IAMember theMember;
                    //find the member, tuple must be left to right with no missing members
                    XmlNode memNod;
                    string theName;
                    string origName;
                    // The name sits on a nested Member element. The key form ".&[" is first
                    // rewritten to ".[" for FindMemberByName, e.g. "[Time].&[2005]" becomes
                    // "[Time].[2005]"; if that finds nothing, the unchanged name is tried with
                    // FindSchemaMemberByName.
                    memNod = getElement(mNod, "Member", 1);
                    origName = memNod.Attributes["Name"].Value;
                    theName = memNod.Attributes["Name"].Value.Replace(".&[", ".[");
                    v35DebugMsg(logFile, "Member is " + origName);
                    theMember = ses.FindMemberByName(theName);
                    if (theMember == null)
                    {
                        theMember = ses.FindSchemaMemberByName(origName);
                    }
                    if (theMember != null)
                    {
                        rms.Add(theMember);
                    }
                    if (theMember == null)
                    {
                        v35DebugMsg(logFile, "** Could not find " + origName + " **");
                    }
                    else
                    {
                        v35DebugMsg(logFile, "Found " + theMember.Name);
                    }
                }

                if (mNod.Name == "Descendants")
                {
                    v35DebugMsg(logFile, "Node is Descendants");
                    IAMember theMember;
                    //there are some details for a descendant set
                    XmlNode levNod = getElement(mNod, "Level", 1);
                    // A Descendants element names a Level and a Member, and the level name is
                    // looked up in the hierarchy of the member that was found.
                    string theLevel = levNod.Attributes["Name"].Value;
                    XmlNode memNod;
                    string theName;
                    string origName;
                    memNod = getElement(mNod, "Member", 1);
                    origName = memNod.Attributes["Name"].Value;
                    theName = memNod.Attributes["Name"].Value.Replace(".&[", ".[");
                    v35DebugMsg(logFile, "level is " + theLevel);
                    v35DebugMsg(logFile, "member is " + origName);
                    // The member is resolved the same way as for a Member element: the name-style
                    // form first, then the original name against the schema.
                    theMember = ses.FindMemberByName(theName);
                    if (theMember == null)
                    {
                        theMember = ses.FindSchemaMemberByName(origName);
                    }
                    // Adds the member's descendants at the named level through the set's
                    // Operation, instead of adding the member itself.
                    if (theMember != null)
                    {
                        //add the descendants
                        rms.Operation.AddAtLevel(theMember, theMember.Level.Hierarchy.Levels[theLevel]);
                    }
                    if (theMember == null)
                    {
                        v35DebugMsg(logFile, "** Could not find " + origName + " **");
                    }
                    else
                    {
                        v35DebugMsg(logFile, "Found " + theMember.Name);
                    }
                }

                if (mNod.Name == "NamedSet")
                {
                    v35DebugMsg(logFile, "Node is NamedSet");
                    IANamedSet  theNamedSet;
                    XmlNode nsNod;
                    string setName;
                    
                    nsNod = getElement(mNod, "NamedSet", 1);
                    setName = nsNod.Attributes["Name"].Value;
                    v35DebugMsg(logFile, "setName is " + setName);
                    // The set is looked up by name among the session's named sets, so it must
                    // already exist there, for example as one created from DDLObjects in
                    // createConnDetails.
                    theNamedSet = ses.NamedSets[setName];
                    if (theNamedSet != null)
                    {
                        rms.AddNamedSet(theNamedSet);
                    }
                    if (theNamedSet == null)
                    {
                        v35DebugMsg(logFile, "** Could not find " + setName + " **");
                    }
                    else
                    {
                        v35DebugMsg(logFile, "Found " + theNamedSet.ExpressionString);
                    }
                }
                
            }
            return rms;
        }
        
        /// <summary>
        /// Returns the occurance-th direct child, counting from 1, whose name equals name exactly,
        /// or null when there are fewer; deeper descendants are not searched. For children
        /// Dimensions, FilterTuple, FilterTuple, occurance 2 returns the third child, and an
        /// occurance of 0 or less never matches. The name of every child inspected is written to
        /// the console.
        /// </summary>
        private XmlNode getElement(XmlNode parent, string name, int occurance)
        {
            int i;
            int j = 1;
            for (i = 0; i < parent.ChildNodes.Count; i++)
            {
                Console.WriteLine(parent.ChildNodes[i].Name);
                if (parent.ChildNodes[i].Name == name)
                {
                    if (j == occurance)
                    {
                        
                        return parent.ChildNodes[i];
                        
                    }
                    else
                    {
                        j = j + 1;
                    }
                }
            }
            
            return null;
        }

        /// <summary>
        /// Appends one line to filename, made of the local time, a colon and msg, and creates the
        /// directory when it is missing. A name that is empty or only whitespace turns logging off.
        /// The file is opened and closed for each message, so each line is written out before the
        /// call returns.
        /// </summary>
        private void v35DebugMsg(String filename, string msg)
        {
            if (filename.Trim() != "")
            {
                string dirName = System.IO.Path.GetDirectoryName(filename);
                if (!string.IsNullOrEmpty(dirName) && !System.IO.Directory.Exists(dirName))
                {
                    System.IO.Directory.CreateDirectory(dirName);
                }
                StreamWriter sw = File.AppendText(filename);
                sw.WriteLine(DateTime.Now.ToString() + ":" + msg);
                sw.Close();
            }
        }
        
    }
}
