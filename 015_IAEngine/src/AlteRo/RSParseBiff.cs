/*
 * Rewrites the workbook stream of an OLE2 spreadsheet so that each sheet hyperlink accepted by
 * ConvertHRefs becomes a FORMULA and STRING pair that calls an added external name. With option
 * RS-SP2 off, it instead only lists those links and writes the input unchanged. parseToFile
 * extracts the stream into a; peek scans read ahead and rewind a_pos, and parse then copies
 * records one by one into the growable buffer b through NextRecord, CopyRecord and the Emit
 * methods. Every byte inserted or dropped is tallied per sheet in _adjusts, and BOUNDSHEET, INDEX,
 * DBCELL and EXTSST offsets are patched in place once output positions are known.
 */
using System;
using System.Text;
using System.Collections;

namespace AlteRo
{
    using System.IO;

    /// <summary>
    /// parseToFile resets only HLINK_STRING's static state. a_pos, _BOF, the BOFs and _adjusts
    /// arrays and the record lists start from their field initialisers, so each call relies on a
    /// fresh instance.
    /// </summary>
    internal class RSParseBiff
    {


        /// <summary>
        /// afname receives the output and _a is the whole compound file. _hlinks gets one object[]
        /// {row, column, sheet name, report name, parameters} per convertible link, but only on the
        /// path with RS-SP2 off; otherwise it stays null.
        /// </summary>
        internal void parseToFile(string afname, byte[] _a, string _RSref, out ArrayList _hlinks)
        {
            RSRef = _RSref;
            _hlinks = null;

            ReadCompoundFile compoundFile = new ReadCompoundFile(_a);

            string[] s = compoundFile.GetPropertySetNames();
            foreach (string n in s)
            {
                // ToUpper makes the match case-insensitive, so "Workbook" is found too; the first
                // matching stream wins.
                if (n.ToUpper() == "WORKBOOK")
                {
                    a = compoundFile.GetStream(n);
                    break;
                }
            }

            // When no such stream exists, nothing is written and no output file is created.
            if (a != null)
            {

                // a holds the BIFF

                // Output of biff goes to here - using PARSE UPDATE PENDING logic
                FileStream fs = new FileStream(afname, FileMode.Create, FileAccess.Write);
                bw = new BinaryWriter(fs);
                // HLINK_STRING keeps its SST decoding state in static fields, so it is cleared
                // before any record of this workbook is read. Extract_SST treats all-zero state as
                // the start of a new SST.
                HLINK_STRING._reset();

                if (!IAServiceCore.IAService.IsOptOption("RS-SP2"))
                {
                    _hlinks = parse_HLINKS();
                    // The original compound file is written rather than BIFF
                    bw.Write(_a);
                }
                else
                {
                    // pre_parse_NoHLINKS must run before parse. It fills _hlink_strings with the
                    // cells to convert, and parse captures LABEL and LABELSST text only for cells
                    // already in that list.
                    if (pre_parse_NoHLINKS())
                    {
                        // this workbook doesn't contain any HLINKs to convert to RSWeb
                        // so just pass as is
                        bw.Write(_a);
                    }
                    else
                    {
                        // Output of BIFF goes to here - using two pass technique

                        b = new byte[a.Length + 4096];
                        // b was sized with 4096 spare bytes for the inserted SUPBOOK, EXTERNNAME,
                        // EXTERNSHEET, FORMULA and STRING records; EnsureOutCapacity grows it if
                        // that is not enough.
                        b_pos = 0;

                        // update BIFF itself - but allow for record length beyond 2048
                        parse();

                        // Only the first b_pos bytes of b form the new stream; the spare capacity
                        // after them is not passed on.
                        WriteCompoundFile compoundWrite = new WriteCompoundFile(b, (int)b_pos, bw);

                        compoundWrite.write();
                    }
                }
                bw.Flush();
                bw.Close();

            }
        }

        /// <summary>
        /// One forward pass. The first phase copies WorkbookGlobals and splices in the add-in
        /// EXTERNNAME IADRILLRS, plus an add-in SUPBOOK, internal SUPBOOK and EXTERNSHEET when no
        /// add-in SUPBOOK exists yet. The second phase copies every remaining record, replacing
        /// each convertible sheet HLINK with FORMULA and STRING records, and finally patches
        /// BOUNDSHEET positions. Always returns true.
        /// </summary>
        internal bool parse()
        {

            bool hasAddins = false;
            int curr_exname_list = 0;

            // we need a pass of the biff8 over workbookGlobals
            // without actually parsing it to find out if there is
            // already an addins ref etc
            if (pre_parse_WorkbookGlobals(out hasAddins))
            {
                // Both phases share atEOF and the read position. The first loop breaks right after
                // its splice, so the second loop carries on from the following record.
                while (!atEOF)
                {
                    c = NextRecord();

                    if (hasAddins)
                    {
                        // find the position in the SUPBOOK that
                        // references  "EXTERN-SOFT:ADDINS" and 
                        // add after it

                        if (c == r_types.SUPBOOK && isa_SUPBOOK_Addins())
                        {
                            // copy the SUPBOOK Addins record
                            CopyRecord();

                            // copy and count the EXTERNNAMEs
                            while (NextRecord_isa(r_types.EXTERNNAME))
                            {
                                // NextRecord_isa consumes the record it tests. When it fails, that
                                // first non-EXTERNNAME record sits unwritten in b_h and record, so
                                // the EXTERNNAME emitted below lands before it and the CopyRecord
                                // after it writes it out.
                                CopyRecord();
                                curr_exname_list += 1;
                            }

                            // add our EXTERNNAME to list before it gets copied out
                            EmitEXTERNNAME("IADRILLRS");
                            // curr_exname_list is now the position of IADRILLRS in this SUPBOOK's
                            // name list, counting from 1. With two existing names it is 3, and
                            // EmitFORMULA stores it as the name index.
                            curr_exname_list += 1;

                            // and copy the last one

                            CopyRecord();

                            // Leaves the first phase; the main loop below continues with the next
                            // record.
                            break;
                        }
                        else
                        {
                            // just copy it
                            CopyRecord();
                        }
                    }
                    else
                    {
                        // Without an add-in SUPBOOK, the new SUPBOOK and EXTERNNAME go straight
                        // after COUNTRY. The inner scan then either inserts an internal SUPBOOK
                        // and EXTERNSHEET before the first sheet BOF, or rewrites the ones already
                        // present.
                        if (c == r_types.COUNTRY)
                        {
                            // Need to add SUPBOOK (before the EXTERNSHEET)
                            // to WorkbookGlobals

                            CopyRecord();

                            // _BOF is 1 while WorkbookGlobals is read, so these inserted bytes are
                            // counted in _adjusts[0].
                            EmitSUPBOOK_Addins();
                            // Copy SUPBOOK and EXTERNNAME to outs
                            EmitEXTERNNAME("IADRILLRS");
                            curr_exname_list += 1;

                            while (!atEOF)
                            {
                                c = NextRecord();

                                // Reaching a BOF first means no SUPBOOK followed COUNTRY. Because
                                // c is BOF, Emit_AdjustSUPBOOK_Internal counts its 8 bytes, and
                                // Emit_AdjustEXTERNSHEET builds a new two-entry EXTERNSHEET.
                                if (c == r_types.BOF)
                                {
                                    // first issue new SUPBOOK with the sheet count
                                    Emit_AdjustSUPBOOK_Internal(BOUNDSHEET_Records.Count);

                                    // add to EXTERNSHEET scount+3
                                    Emit_AdjustEXTERNSHEET();

                                    // the sheet starts after the inserted records
                                    BOFs[_BOF - 1] = b_pos;
                                    // _header set BOFs[_BOF - 1] and thisBOF_at before the
                                    // inserted records were written. Both are moved to b_pos so
                                    // that BOUNDSHEET (via BOFs) and INDEX (via thisBOF_at) point
                                    // at where this BOF actually lands.
                                    thisBOF_at = b_pos;
                                    CopyRecord();

                                    // now EOF WorkbookGlobals
                                    break;
                                }
                                else if (c == r_types.SUPBOOK)
                                {
                                    // The existing SUPBOOK is replaced rather than copied. The new
                                    // 8-byte record reuses the sheet count from its first two body
                                    // bytes, and because c is SUPBOOK no adjustment is recorded.
                                    Emit_AdjustSUPBOOK_Internal(sheetCount_InternalSUPBOOK());
                                    while (!atEOF)
                                    {
                                        c = NextRecord();

                                        // Records between the SUPBOOK and the EXTERNSHEET or first
                                        // BOF are copied unchanged.
                                        if (c == r_types.BOF || c == r_types.EXTERNSHEET)
                                        {
                                            // On EXTERNSHEET the record is extended in place of
                                            // the original. On BOF there was none, so a new one is
                                            // inserted ahead of the sheet.
                                            Emit_AdjustEXTERNSHEET();
                                            if (c == r_types.BOF)
                                            {
                                                // the sheet starts after the inserted records
                                                BOFs[_BOF - 1] = b_pos;
                                                thisBOF_at = b_pos;
                                                CopyRecord();
                                            }
                                            break;
                                        }
                                        CopyRecord();
                                    }

                                    break;
                                }

                                CopyRecord();
                            }

                            break;
                        }
                        else
                        {
                            // just copy it
                            CopyRecord();
                        }
                    }
                }
            }

            // Second phase, running through every sheet. NextRecord's return value is ignored; c
            // holds the type, with a CONTINUE after SST reported as SST.
            while (!atEOF)
            {

                NextRecord();
                // the end of a sheet, not of a substream embedded in it
                if (c == r_types.EOF && _depth == 0)
                {
                    // A top-level EOF closes a substream at sheet level, and by then all of that
                    // sheet's DBCELL positions are known. The INDEX and EXTSST bodies held since
                    // the last such EOF are therefore rewritten at their stored positions.
                    ClearSkipRecords();
                    EmitPendingUpdates();
                }

                // A skipped record is not written, and its header and body length are subtracted
                // from the current sheet's adjustment. skipRecords is cleared at each top-level
                // EOF, so a skip lasts for one sheet.
                if (IsToSkip(c))
                {
                    // we can't copy out this record
                    // so shorten the output put pos

                    Adjust(-(@record.Length + 4));
                }
                else
                {

                    // Handle raw os biff hyperlink
                    if (c == r_types.HLINK && _BOF > 1)
                    {

                        // Only hyperlinks inside sheets (_BOF above 1) are converted; any HLINK in
                        // WorkbookGlobals is copied as it is.
                        string repName;
                        string param;
                        int row;
                        int col;

                        // HandleHyperlink parses the body again and returns true only for links
                        // that ConvertHRefs accepts; all others are copied unchanged.
                        if (HandleHyperlink(@record, out row, out col, out repName, out param))
                        {
                            // replace record bytes with new one

                            Adjust(-(@record.Length + 4));

                            // The HLINK is dropped and a FORMULA/STRING pair is written at the
                            // same cell. Find supplies the cell's shown text and XF index,
                            // replacing this 15 when the cell is listed.
                            int xf_index = 15; // default

                            string cvalue = HLINK_STRING.Find(_hlink_strings, row, col, out xf_index);

                            // at last substitute
                            EmitFORMULA(row, col, curr_exname_list, RSRef, cvalue,
                                repName, param, xf_index);
                            // The STRING record must directly follow its FORMULA, whose value
                            // field marks a string result.
                            EmitSTRING(cvalue);
                        }
                        else
                        {
                            CopyRecord();
                        }
                    }
                    else
                    {
                        CopyRecord();
                    }

                }

            }

            // Runs after all sheets, when every BOF output position is final, and writes those
            // positions into the BOUNDSHEET records of WorkbookGlobals.
            EmitFinalPendingUpdates();

            return true;
        }

        /// <summary>
        /// Read-only scan through the whole stream for the RS-SP2-off path. It returns one object[]
        /// per convertible HLINK, or null when there are none. a_pos, atEOF and BOUNDSHEET_Records
        /// are restored afterwards, while c is left at the last type peeked.
        /// </summary>
        private ArrayList parse_HLINKS()
        {
            ArrayList _hlinks = new ArrayList();

            long oldPos = a_pos;
            int nslevel = 0;
            int depth = 1; // the WorkbookGlobals BOF is read before the loop

            // we need a pass of the biff8 over workbookGlobals
            // without actually parsing it to find out if there is
            // already an addins ref etc

            c = Peek_NextRecord();
            if (isa_BOF_WorkbookGlobals())
            {
                while (!atEOF)
                {
                    c = Peek_NextRecord();
                    if (c == r_types.BOUNDSHEET)
                    {
                        // BOUNDSHEET records sit in WorkbookGlobals ahead of every sheet, so the
                        // list is complete before any sheet HLINK is reached.
                        BOUNDSHEET_Records.Add(new NewRecordEntry(c, @record, cout_pos + 4));
                    }
                    else if (c == r_types.BOF)
                    {
                        // substreams embedded in a sheet are not sheets
                        if (depth == 0)
                        {
                            // Example: after the globals EOF, depth is 0, so the first sheet BOF
                            // makes nslevel 1 and depth 1, and a chart BOF inside it only raises
                            // depth to 2.
                            nslevel += 1;
                        }
                        depth += 1;
                    }
                    else if (c == r_types.EOF)
                    {
                        depth -= 1;
                    }
                    else if (c == r_types.HLINK)                    {
                        if (HandleHyperlink(@record, out int row, out int col, out string repName, out string param))
                        {
                            // nslevel counts sheets from 1, hence the minus one. The sheet name
                            // starts at body offset 6 of the matching BOUNDSHEET.
                            NewRecordEntry et = (NewRecordEntry)BOUNDSHEET_Records[nslevel - 1];
                            string sheetName = asSheetNameString(et.b, 6);

                            object[] o = new object[] { row, col, sheetName, repName, param };
                            _hlinks.Add(o);
                        }
                    }
                }
            }

            // Rewinds so the next reader starts again at the stream's first record.
            a_pos = oldPos;
            atEOF = false;

            BOUNDSHEET_Records.Clear();

            return _hlinks.Count > 0 ? _hlinks : null;
        }

        /// <summary>
        /// Peeks every record of the stream, not only WorkbookGlobals, and registers each
        /// convertible HLINK's cell in _hlink_strings. Returns true when none converts. Two links
        /// to the same cell add two entries, and the Extract methods and Find stop at the first
        /// match.
        /// </summary>
        private bool pre_parse_NoHLINKS()
        {
            long oldPos = a_pos;

            // we need a pass of the biff8 over WorkbookGlobals.
            // If there are no HLINKS, we can just write the original

            c = Peek_NextRecord();
            if (isa_BOF_WorkbookGlobals())
            {
                while (!atEOF)
                {
                    c = Peek_NextRecord();
                    if (c == r_types.HLINK)
                    {
                        needsConvertHLINK(@record);
                    }
                }
            }

            a_pos = oldPos;

            // The peek loop ends by setting atEOF, which parse's loops test, so it is cleared
            // here.
            atEOF = false;

            return _hlink_strings.Count == 0;
        }

        /// <summary>
        /// Peeks from the start through the WorkbookGlobals EOF and reports whether a SUPBOOK with
        /// the add-in body that EmitSUPBOOK_Addins writes is already there. Returns true in every
        /// case; a_pos is rewound but atEOF is left as the peeks set it.
        /// </summary>
        private bool pre_parse_WorkbookGlobals(out bool _hasAddins)
        {
            // we need a pass of the biff8 over WorkbookGlobals to find out if
            // internal or external sub book list exists that we need
            // to append

            _hasAddins = false;

            long oldPos = a_pos;

            c = Peek_NextRecord();

            if (isa_BOF_WorkbookGlobals())
            {
                // c is BOF on entry and is tested before each read, so the loop ends right after
                // peeking the first EOF.
                while (c != r_types.EOF && !atEOF)
                {
                    c = Peek_NextRecord();
                    if (c == r_types.SUPBOOK)
                    {
                        if (isa_SUPBOOK_Addins())
                        {
                            _hasAddins = true;
                        }
                    }

                }
            }

            a_pos = oldPos;

            return true;
        }

        /// <summary>
        /// Quick test on raw bytes. It needs the OLE2 check to pass, then reads the first two bytes
        /// of each 512-byte sector after the header as a little-endian type; bytes 0x09, 0x08 give
        /// 0x0809, the BOF type. Returns false when no sector starts with BOF.
        /// </summary>
        public static bool IsBiffFormat(byte[] aa)
        {

            if (!ReadCompoundFile.IsOLE2Format(aa)) return false;

            for (int mybof = 512; mybof < aa.Length; mybof += 512)
            {

                r_types m_c = (r_types)asInt(aa[mybof], aa[mybof + 1]);

                // All compound sectors are 512 bytes long
                // so we can tell at magic number offset 512 is a compound file
                // and then we just look for where the 2057 == BOF is
                // we are going for the FIRST BOF record
                if (m_c == r_types.BOF)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Header buffer reused for every record: bytes 0-1 hold the type and bytes 2-3 the body
        /// length. CopyRecord writes these same bytes back, and the buffer is set to null when
        /// _record ends the stream.
        /// </summary>
        private byte[] b_h = new byte[4];

        /// <summary>
        /// Record type codes, compared against the first two header bytes read little-endian. Types
        /// not listed still cast into the enum and pass through CopyRecord unchanged.
        /// </summary>
        internal enum r_types
        {
            /// <summary>
            /// Also the initial value of c and last_c; _record treats a record of type 0 as the end
            /// of the data.
            /// </summary>
            SKIP = 0,
            BOF = 0x0809,
            EOF = 0x000A,
            BOUNDSHEET = 0x85,
            SUPBOOK = 0x1AE,
            EXTERNSHEET = 0x17,
            DIMENSIONS = 0x00000200,
            BLANK = 0x00000201,
            MULBLANK = 0x00BE,
            RECALID = 0x01C1,
            ROW = 0x00000208,
            NOTE = 0x1C,
            TXO = 0x1B6,
            RK = 0x7E,
            RK2 = 0x27E,
            MULRK = 0xBD,
            INDEX = 0x20B,
            DBCELL = 0x000000D7,
            SST = 0x000000FC,
            COLINFO = 0x7D,
            EXTSST = 0xFF,
            CONTINUE = 0x3C,
            LABEL = 0x204,
            RSTRING = 0xD6,
            LABELSST = 0x000000FD,
            NUMBER = 0x00000203,
            NAME = 0x18,
            TABID = 0x13D,
            ARRAY = 0x221,
            STRING = 0x00000207,
            FORMULA = 0x0406,
            FORMULA2 = 0x0006,
            SHAREDFORMULA = 0x04BC,
            FORMAT = 0x41E,
            XF = 0xE0,
            BOOLERR = 0x205,
            INTERFACEHDR = 0xE1,
            SAVERECALC = 0x05F,
            INTERFACEEND = 0x000000E2,
            XCT = 0x59,
            CRN = 0x5A,
            DEFCOLWIDTH = 0x55,
            DEFAULTROWHEIGHT = 543 + 6, // Last Used value of 543 as at 20121221
            WRITEACCESS = 0x5C,
            WSBOOL = 0x81,
            CODEPAGE = 0x42,
            DSF = 0x161,
            FNGROUPCOUNT = 0x9C,
            COUNTRY = 0x8C,
            PROTECT = 0x12,
            SCENPROTECT = 0xDD,
            OBJPROTECT = 0x63,
            PRINTHEADERS = 0x2A,
            HEADER = 0x14,
            FOOTER = 0x15,
            HCENTER = 0x83,
            VCENTER = 0x84,
            FILEPASS = 0x2F,
            SETUP = 0xA1,
            PRINTGRIDLINES = 0x2B,
            GRIDSET = 0x82,
            GUTS = 0x80,
            WINDOWPROTECT = 0x19,
            PROT4REV = 0x1AF,
            PROT4REVPASS = 0x1BC,
            PASSWORD = 0x13,
            REFRESHALL = 0x1B7,
            WINDOW1 = 0x3D,
            WINDOW2 = 0x23E,
            BACKUP = 0x40,
            HIDEOBJ = 0x8D,
            NINETEENFOUR = 0x22,
            PRECISION = 0x0E,
            BOOKBOOL = 0xDA,
            FONT = 0x31,
            MMS = 0xC1,
            CALCMODE = 0xD,
            CALCCOUNT = 0xC,
            REFMODE = 0xF,
            TEMPLATE = 0x60,
            OBJPROJ = 0xD3,
            DELTA = 0x10,
            MERGEDCELLS = 0x00E5,
            ITERATION = 0x11,
            STYLE = 0x293,
            USESELFS = 0x160,
            HORIZONTALPAGEBREAKS = 0x1B,
            SELECTION = 0x1D,
            HLINK = 0x000001B8,
            OBJ = 0x5D,
            MSODRAWING = 0xEC,
            MSODRAWINGGROUP = 0xEB,
            LEFTMARGIN = 0x26,
            RIGHTMARGIN = 0x27,
            TOPMARGIN = 0x28,
            BOTTOMMARGIN = 0x29,
            EXTERNNAME = 0x23,
            PALETTE = 0x92,
            PLS = 0x4D,
            SCL = 0xA0,
            PANE = 0x41,
            WEIRD1 = 0xEF,
            FONTX = 0x1026,
            IFMT = 0x104E,
            FBI = 0x1060,
            /// <summary>
            /// Returned by NextRecord and Peek_NextRecord when a header or body cannot be read in
            /// full.
            /// </summary>
            UNKNOWN = 65535
        };

        /// <summary>
        /// A record body held for later rewriting: its type, the body array and an output position
        /// where _out writes it back. _record allocates a new array per record, so edits made to a
        /// held array are not overwritten by later reads. Callers store the body start (cout_pos +
        /// 4), except for DBCELL, which stores its header position.
        /// </summary>
        internal class NewRecordEntry
        {
            private r_types _t;
            private byte[] _b;
            private long _p;

            internal NewRecordEntry(r_types t, byte[] b, long pos)
            {
                _t=t;
                _b=b;
                _p=pos;
            }

            internal NewRecordEntry(r_types t, byte[] b)
            {
                _t=t;
                _b=b;
                _p=0;
            }

            internal r_types t
            {
                get
                {
                    return _t;
                }
            }

            internal byte[] b
            {
                get
                {
                    return _b;
                }
            }

            internal long p
            {
                get
                {
                    return _p;
                }
            }
        }

        // output

        private BinaryWriter bw;


        /// <summary>
        /// Body of the current record. It is null before the first BOF, since _record reads no body
        /// then, and null after the stream ends.
        /// </summary>
        byte[] record;
        int len_record = 0;
        /// <summary>
        /// Type of the current record. After a CONTINUE that follows SST, _record sets this to SST,
        /// so last_c stays SST across a run of CONTINUEs.
        /// </summary>
        r_types c = r_types.SKIP;
        /// <summary>
        /// Previous record's type, read only by _record to tell an SST CONTINUE from any other.
        /// </summary>
        r_types last_c = r_types.SKIP;
        /// <summary>
        /// Input position of the current header, taken by _header before the header is read.
        /// </summary>
        long c_pos = 0;
        /// <summary>
        /// Output position at which the current header is or would be written, taken by _header
        /// before anything for the record is written.
        /// </summary>
        long cout_pos = 0;

        //the running sheet number relocated to index array

        long[] BOFs = new long[10];
        /// <summary>
        /// Count of sheet-level BOFs read by NextRecord, WorkbookGlobals included. _BOF - 1 indexes
        /// the current entry in BOFs (each such BOF's output position, entry 0 being
        /// WorkbookGlobals) and in _adjusts.
        /// </summary>
        int _BOF = 0;
        int _EOF = 0;
        int _depth = 0; // substreams open at the record read
        /// <summary>
        /// Set at the first BOF and never cleared; until then _record neither reads nor keeps a
        /// body.
        /// </summary>
        bool atBOF = false;
        bool atEOF = false;
        /// <summary>
        /// Output position of the first ROW since the last DBCELL or top-level EOF; 0 means none
        /// has been recorded yet.
        /// </summary>
        long firstROW_at = 0;
        /// <summary>
        /// Output position of the current sheet's BOF, the base from which AdjustIndex measures
        /// DBCELL offsets.
        /// </summary>
        long thisBOF_at = 0;

        /// <summary>
        /// Cells hit by convertible hyperlinks, filled by pre_parse_NoHLINKS and completed as LABEL
        /// and LABELSST records pass.
        /// </summary>
        ArrayList _hlink_strings = new ArrayList();

        // final flush of updates
        ArrayList updateRecords = new ArrayList();

        /// <summary>
        /// WorkbookGlobals BOUNDSHEET bodies in stream order, each with its body's output position,
        /// patched by EmitFinalPendingUpdates.
        /// </summary>
        ArrayList BOUNDSHEET_Records = new ArrayList();
        /// <summary>
        /// DBCELL records of the current sheet in order, each with its header's output position;
        /// cleared at each top-level EOF.
        /// </summary>
        ArrayList DBCELL_Records = new ArrayList();

        /// <summary>
        /// Record types to drop from the output; keys are types, and any non-null value marks a
        /// type as skipped.
        /// </summary>
        Hashtable skipRecords = new Hashtable();

        /// <summary>
        /// Net bytes inserted minus removed per sheet, indexed like BOFs.
        /// </summary>
        int[] _adjusts = new int[10];
        /// <summary>
        /// The workbook stream being read.
        /// </summary>
        byte[] a;
        /// <summary>
        /// The rewritten workbook stream, valid up to b_pos.
        /// </summary>
        byte[] b;
        /// <summary>
        /// Next byte of a to read; the peek scans save and restore it.
        /// </summary>
        long a_pos = 0;
        /// <summary>
        /// Next free byte of b; every _out without a position appends here.
        /// </summary>
        long b_pos = 0;

        /// <summary>
        /// Written as the first string operand of every emitted formula.
        /// </summary>
        private string RSRef;

        /// <summary>
        /// One cell targeted by a convertible hyperlink, with the text and XF index found for it.
        /// The class also holds a static, streaming SST decoder shared by all instances, in which
        /// _sst entry i holds SST string i once that string has been fully read.
        /// </summary>
        internal class HLINK_STRING
        {
            internal HLINK_STRING(int row, int col)
            {
                _row = row;
                _col = col;
            }

            internal static void _reset()
            {
                _sst.Clear();
                _sst_ns = 0;
                _sst_at = 0;
                _sst_part = null;
                _sst_left = 0;
                _sst_skip = 0;
            }

            internal static int _sst_ns = 0; // not used, as count is number of records
                                             // (not Bytes) - this could be massive
                                             // and exceed memory, therefore extracted as read
            internal static int _sst_at = 0;
            private static StringBuilder _sst_part = null; // string split over records
            private static int _sst_left = 0; // characters still to read for _sst_part
            private static int _sst_skip = 0; // rich text runs and extended data to pass over

            /// <summary>
            /// Returns the text for the first entry at row/col: its LABEL string or the SST string
            /// at its index. If that SST index has not been read, the search moves on to later
            /// entries and can end in "No String", with xf still set from the matched entry. Relies
            /// on the cell's LABEL or LABELSST record having passed through _record before the
            /// HLINK is reached.
            /// </summary>
            internal static string Find(ArrayList list, int row, int col, out int xf)
            {

                xf = 15; // default

                foreach (HLINK_STRING ls in list)
                {
                    if (ls._row == row && ls._col == col)
                    {
                        xf = ls._xf;
                        if (ls._indxSST > -1 && ls._s == null)
                        {
                            // look it up from the SST
                            if (_sst.Count <= ls._indxSST)
                            {
                                continue;
                            }
                            return (string)_sst[ls._indxSST];
                        }
                        else
                        {
                            return ls._s;
                        }
                    }
                }
                return "No String";
            }

            /// <summary>
            /// Completed SST strings in SST order, filled by Extract_SST.
            /// </summary>
            internal static ArrayList _sst = new ArrayList();

            /// <summary>
            /// Fills only cells already in list, and only the first match. The text is read with
            /// asUnicodeString16 from body offset 6, after row, column and XF index.
            /// </summary>
            internal static void Extract_LABEL(ArrayList list, byte[] b)
            {
                // extractLABEL strings ROWB0B1, COLB2B3, XFB4B5, String16 at B6
                int row = asInt(b[0], b[1]);
                int col = asInt(b[2], b[3]);

                foreach (HLINK_STRING ls in list)
                {
                    if (ls._row == row && ls._col == col)
                    {
                        // xf index 
                        ls._xf = asInt(b[4], b[5]);
                        int startString = 6;
                        ls._s = asUnicodeString16(b, ref startString);
                        return;
                    }
                }
            }

            /// <summary>
            /// Keeps the 4-byte SST index from body offset 6 for the first matching cell; Find
            /// resolves it to text later.
            /// </summary>
            internal static void Extract_LABELSST(ArrayList list, byte[] b)
            {
                // extract LABELSST strings row B0B1, COL B2B3, XF B4B5, continue to SST at B6

                int row = asInt(b[0], b[1]);
                int col = asInt(b[2], b[3]);

                foreach (HLINK_STRING ls in list)
                {
                    if (ls._row == row && ls._col == col)
                    {
                        // xf index 
                        ls._xf = asInt(b[4], b[5]);
                        ls._indxSST = asInt(b[6], b[7], b[8], b[9]);
                        return;
                    }
                }

            }

            /// <summary>
            /// Called for the SST body and for each CONTINUE after it. Partial state is kept in
            /// statics between calls: _sst_part holds a string whose characters ran past the end of
            /// a record, _sst_left counts the characters still due, and _sst_skip the rich-text and
            /// extended bytes still to pass over.
            /// </summary>
            internal static void Extract_SST(byte[] b)
            {
                int start = 0;

                // All-zero state means no string has been started yet, so this is the first SST
                // body, and its 8-byte count header is skipped.
                if (_sst_at == 0 && _sst_part == null && _sst_skip == 0)
                {
                    // the first time
                    _sst_ns = asInt(b[4], b[5], b[6], b[7]);
                    start = 8;
                }

                // extract SST 
                while (start < b.Length)
                {
                    bool wide;
                    // A string split across records resumes with a one-byte option flag at the
                    // start of the CONTINUE, so each part can be 8-bit or 16-bit on its own.
                    if (_sst_part != null)
                    {
                        // characters continued from the previous record restate their option flags
                        wide = (b[start] & 0x01) == 1;
                        start += 1;
                    }
                    else if (_sst_skip > 0)
                    {
                        // Rich-text runs and extended data can also cross a record boundary; as
                        // many bytes as this record holds are passed over.
                        int n = Math.Min(_sst_skip, b.Length - start);
                        start += n;
                        _sst_skip -= n;
                        continue;
                    }
                    else
                    {
                        // New string header: a 2-byte character count and a flag byte. Bit 0x08
                        // adds a 2-byte run count, with 4 bytes per run to skip, and bit 0x04 adds
                        // a 4-byte extended-data size. Example: flags 0x09 with 3 runs add 12 to
                        // _sst_skip.
                        _sst_left = asInt(b[start], b[start + 1]);
                        int flags = b[start + 2];
                        start += 3;
                        wide = (flags & 0x01) == 1;
                        if ((flags & 0x08) != 0)
                        {
                            _sst_skip += asInt(b[start], b[start + 1]) * 4;
                            start += 2;
                        }
                        if ((flags & 0x04) != 0)
                        {
                            _sst_skip += asInt(b[start], b[start + 1], b[start + 2], b[start + 3]);
                            start += 4;
                        }
                        _sst_part = new StringBuilder();
                    }

                    // Stops when the string is complete or the record runs out; a 16-bit character
                    // needs both of its bytes in this record. Example: 5 wide characters with 6
                    // bytes left read 3, leaving _sst_left at 2 for the next CONTINUE.
                    while (_sst_left > 0 && start + (wide ? 1 : 0) < b.Length)
                    {
                        _sst_part.Append(wide ? (char)asInt(b[start], b[start + 1]) : (char)b[start]);
                        start += wide ? 2 : 1;
                        _sst_left -= 1;
                    }

                    // _sst_at counts completed strings, so each string's index in _sst equals the
                    // SST index that LABELSST records store.
                    if (_sst_left == 0)
                    {
                        _sst.Add(_sst_part.ToString());
                        _sst_part = null;
                        _sst_at++;
                    }
                }
            }

            /// <summary>
            /// -1 until a LABELSST for this cell supplies an index.
            /// </summary>
            internal int _indxSST = -1;
            internal int _row;
            internal int _col;
            internal int _xf;
            internal string _s;
        }


        public RSParseBiff()
        {
        }

        /// <summary>
        /// Sum of the adjustments of every sheet opened so far.
        /// </summary>
        int TotalAdjusts()
        {
            int wk = 0;
            for (int n = 0; n < _BOF; n++)
            {
                wk += this._adjusts[n];
            }
            return wk;
        }

        /// <summary>
        /// Copies up to len bytes from a at a_pos into into, starting at index at, and advances
        /// a_pos. It returns fewer than len only at the end of a; for example, 2 bytes left with
        /// len 4 give 2.
        /// </summary>
        int a_Read(byte[] into, int at, int len)
        {
            for (int i = 0; i < len; i++)
            {

                if (a_pos == a.Length)
                {
                    return i;
                }
                else
                {
                    into[at + i] = a[a_pos++];
                }

            }
            return len;
        }

        /// <summary>
        /// Reads one record with full bookkeeping: sheet counting, positions, string capture and
        /// offset records. Returns UNKNOWN if the header or body is short, otherwise c, which
        /// _record may have turned from CONTINUE into SST.
        /// </summary>
        r_types NextRecord()
        {
            if (_header())
            {
                if (!_record())
                {
                    return (r_types.UNKNOWN);
                }

            }
            else
            {
                return (r_types.UNKNOWN);
            }
            return c;
        }

        /// <summary>
        /// Reads one record with none of _header's or _record's bookkeeping, always reading the
        /// body. The pre-scans use it and rewind a_pos afterwards.
        /// </summary>
        r_types Peek_NextRecord()
        {
            if (_peek_header())
            {
                if (!_peek_record())
                {
                    return (r_types.UNKNOWN);
                }
            }
            else
            {
                return (r_types.UNKNOWN);
            }

            return c;
        }

        /// <summary>
        /// Consumes the record whatever its type, so a failed test still leaves that record as the
        /// current one.
        /// </summary>
        bool NextRecord_isa(r_types t)
        {
            return NextRecord() == t;
        }

        /// <summary>
        /// Writes the current header and body unchanged at b_pos. A null header or body is left
        /// out, and so is a body of length 0.
        /// </summary>
        void CopyRecord()
        {
            this._out_header();
            this._out_record();
        }

        /// <summary>
        /// Sets c and last_c only; on a short read it sets atEOF.
        /// </summary>
        bool _peek_header()
        {
            if (a_Read(b_h, 0, 4) == 4)
            {
                last_c = c;
                c = (r_types)RSParseBiff.asInt(b_h[0], b_h[1]);
                return true;
            }

            atEOF = true;
            return false;
        }

        /// <summary>
        /// cout_pos equals b_pos here, since nothing has yet been written for this record.
        /// </summary>
        bool _header()
        {
            c_pos = a_pos;
            cout_pos = b_pos;

            if (a_Read(b_h, 0, 4) == 4)
            {
                last_c = c;
                c = (r_types)RSParseBiff.asInt(b_h[0], b_h[1]);

                // substreams embedded in a sheet, such as charts, are not sheets
                if (c == r_types.BOF && _depth++ == 0)
                {
                    // _depth++ runs only for BOF records because && short-circuits. A depth of 0
                    // before the increment marks a sheet-level BOF, while a BOF nested in a sheet
                    // only raises the depth. BOFs and _adjusts are doubled together so they stay
                    // the same length.
                    if (_BOF >= BOFs.Length)
                    {
                        Array.Resize(ref BOFs, BOFs.Length * 2);
                        Array.Resize(ref _adjusts, _adjusts.Length * 2);
                    }
                    // Before anything for this record is written, b_pos is the output position of
                    // this BOF header.
                    BOFs[_BOF] = b_pos;
                    // this is the start of a new sheet
                    _BOF += 1;
                    atBOF = true;
                    thisBOF_at = cout_pos;
                }
                else if (c == r_types.EOF)
                {
                    // An EOF at any depth lowers _depth, balancing the BOF increments.
                    _EOF += 1;
                    _depth -= 1;
                }

                return true;
            }

            atEOF = true;
            return false;
        }

        /// <summary>
        /// On a short body it sets atEOF and returns false.
        /// </summary>
        bool _peek_record()
        {

            len_record = RSParseBiff.asInt(b_h[2], b_h[3]);
            record = new byte[len_record];

            int recs = a_Read(record, 0, len_record);

            atEOF = recs == len_record ? false : true;

            return !atEOF;
        }

        /// <summary>
        /// Before the first BOF, no body is read and true is returned. After it, the body is read
        /// and routed: BOUNDSHEET and DBCELL are kept for patching (DBCELL after its own offset is
        /// corrected), INDEX and EXTSST are held as pending updates, and the first ROW of a block
        /// is noted. SST, LABEL and LABELSST feed HLINK_STRING.
        /// </summary>
        bool _record()
        {

            record = null;
            len_record = 0;

            if (atBOF)
            {

                // A zero type is taken as the end of the data. Clearing b_h and record makes a
                // following CopyRecord write nothing.
                if (c == 0)
                {
                    b_h = null;
                    record = null;
                    atEOF = true;
                    return false;
                }

                len_record = RSParseBiff.asInt(b_h[2], b_h[3]);
                record = new byte[len_record];

                int recs = a_Read(record, 0, len_record);


                // A short body means the stream was truncated; the record is dropped, atEOF is set
                // and false is returned.
                if (recs == len_record)
                {
                    if (c == r_types.BOUNDSHEET)
                    {
                        BOUNDSHEET_Records.Add(
                            new NewRecordEntry(c, record, this.cout_pos + 4));
                    }
                    else if (c == r_types.DBCELL)
                    {
                        AdjustDBCell();

                        DBCELL_Records.Add(
                            new NewRecordEntry(c, record, this.cout_pos));
                    }
                    else if (c == r_types.INDEX || c == r_types.EXTSST)
                    {

                        // INDEX and EXTSST are still copied out unchanged by the caller now;
                        // EmitPendingUpdates later rewrites the held arrays in place.
                        AddToPendingUpdate();

                    }

                    else if (c == r_types.ROW)
                    {
                        if (firstROW_at == 0)
                        {
                            firstROW_at = cout_pos;
                        }

                    }

                    else if (c == r_types.SST)
                    {
                        // read SST records while they are accumulating (for less memory usage)
                        HLINK_STRING.Extract_SST(record);
                    }
                    else if (c == r_types.CONTINUE && last_c == r_types.SST)
                    {
                        // read SST records while they are accumulating (for less memory usage)
                        HLINK_STRING.Extract_SST(record);
                        // Reporting the CONTINUE as SST makes last_c SST for the next record, so
                        // every CONTINUE in a run is decoded.
                        c = r_types.SST;
                    }
                    else if (c == r_types.LABELSST)
                    {
                        // read SST records while they are accumulating (for less memory usage)
                        HLINK_STRING.Extract_LABELSST(_hlink_strings, record);
                    }
                    else if (c == r_types.LABEL)
                    {

                        // read SST records while they are accumulating (for less memory usage)
                        HLINK_STRING.Extract_LABEL(_hlink_strings, record);
                    }

                    return true;
                }

                b_h = null;
                record = null;
                atEOF = true;
                return false;
            }
            return true;

        }

        /// <summary>
        /// Adds k to the current sheet's entry; this needs _BOF of at least 1, that is, a call
        /// after the first BOF.
        /// </summary>
        void Adjust(int k)
        {
            _adjusts[_BOF - 1] += k;
        }
        /// <summary>
        /// Sums the adjustments of every sheet whose BOF output position is below p. Example: BOFs
        /// {0, 5000} with adjustments {40, -8} give 32 for p 6000 and 40 for p 100.
        /// </summary>
        int AdjustForPosition(int p)
        {
            int ad = 0;
            for (int n = 0; n < _BOF; n++)
            {
                if (p > BOFs[n])
                {
                    ad += _adjusts[n];
                }
            }
            return ad;
        }
        /// <summary>
        /// Returns one sheet's adjustment rather than a sum. Example: with BOFs {0, 5000}, entry 0
        /// fails because 0 &lt; 0 is false, so last stays 0; entry 1 then passes for any positive
        /// at, and _adjusts[1] is returned.
        /// </summary>
        int AdjustForOffsetPosition(int p, long at)
        {
            long last = 0;
            for (int n = 0; n < _BOF; n++)
            {
                if (at > last && last < BOFs[n])
                {
                    return _adjusts[n];
                }
                else
                {
                    last = BOFs[n];
                }
            }
            return 0;
        }

        /// <summary>
        /// Starting after 16 bytes of INDEX fields, each 4-byte entry i becomes DBCELL i's output
        /// header position minus thisBOF_at. Example: a DBCELL written at 9000 in a sheet whose BOF
        /// is at 8000 gets 1000. An INDEX with more entries than DBCELL_Records holds throws from
        /// the ArrayList lookup.
        /// </summary>
        void AdjustIndex(byte[] r)
        {
            // Index block must have same number of adjusts as DBCELL records

            int p = 16;
            int in_entry = 0;
            while (p < r.Length)
            {
                NewRecordEntry dbr = (NewRecordEntry)DBCELL_Records[in_entry];

                // dbr.p is the location of the DBCELL in the previous version
                // The offset was from the previous version BOF to the DBCELL record
                // new offset is from the (this) BOF to the DBCELL
                int new_offset = (int)(dbr.p - this.thisBOF_at);

                int old_offset = asInt(r[p], r[p + 1], r[p + 2], r[p + 3]);

                if (old_offset != new_offset)
                    setFourBytes(new_offset, r, p);

                p += 4;
                in_entry += 1;
            }
        }

        /// <summary>
        /// The first 4 body bytes of a DBCELL give its distance back to the first ROW of its block,
        /// and they are rewritten as cout_pos minus firstROW_at; a DBCELL at 7200 with its first
        /// ROW at 6000 gets 1200. Resetting firstROW_at lets the next block record its own first
        /// ROW.
        /// </summary>
        void AdjustDBCell()
        {
            int dbcell_offset = asInt(record[0], record[1], record[2], record[3]);

            // new offset is from first row of this sheet to the DBCELL
            int new_offset = (int)(this.cout_pos - this.firstROW_at);

            if (dbcell_offset != new_offset)
                setFourBytes(new_offset, record, 0);

            this.firstROW_at = 0;
        }

        /// <summary>
        /// After a 2-byte field, the EXTSST body holds 8-byte entries whose first 4 bytes are a
        /// stream position. Each position gets AdjustForPosition added; with the figures shown
        /// there, 6000 becomes 6032. Every change is also printed to the console.
        /// </summary>
        void AdjustExtSst(byte[] r)
        {
            for (int i = 2; i < r.Length; i += 8)
            {
                int d = asInt(r[i], r[i + 1], r[i + 2], r[i + 3]);
                int newPos = d + AdjustForPosition(d);

                System.Console.Write("EXTSST {0} changeto {1}", d, newPos);
                setFourBytes(newPos, r, i);
            }
        }

        /// <summary>
        /// True only for a 16-byte BOF body with version 0x0600 and type 0x0005, both read
        /// little-endian from the current record.
        /// </summary>
        bool isa_BOF_WorkbookGlobals()
        {

            if (len_record != 16)
            {
                return false;
            }

            int vers = asInt(record[0], record[1]);
            int type = asInt(record[2], record[3]);

            return (vers == 0x600 && type == 0x005);
        }

        /// <summary>
        /// Matches only the 4-byte body 0x0001, 0x3A01, the same values EmitSUPBOOK_Addins writes.
        /// </summary>
        bool isa_SUPBOOK_Addins()
        {

            if (len_record != 4)
            {
                return false;
            }

            int type = asInt(record[0], record[1]);
            int nametab = asInt(record[2], record[3]);

            return (type == 0x0001 && nametab == 0x3A01);
        }

        /// <summary>
        /// First two body bytes of the current SUPBOOK, used as its sheet count; 0 when the current
        /// record is not a SUPBOOK.
        /// </summary>
        int sheetCount_InternalSUPBOOK()
        {
            if (c != r_types.SUPBOOK)
            {
                return 0;
            }
            return asInt(record[0], record[1]);
        }

        /// <summary>
        /// cout_pos + 4 is the body's output position, so the later rewrite leaves the header
        /// alone.
        /// </summary>
        void AddToPendingUpdate()
        {
            // we need to preserve the record, and copy 
            // it to the output only when at EOF
            NewRecordEntry rec = new NewRecordEntry(c, record, this.cout_pos + 4);
            updateRecords.Add(rec);
        }

        /// <summary>
        /// The type is both key and value, so IsToSkip's null test finds it; adding the same type
        /// twice changes nothing.
        /// </summary>
        void AddToSkipRecords(r_types t)
        {
            skipRecords[t] = t;
        }

        void ClearSkipRecords()
        {
            skipRecords.Clear();
        }
        /// <summary>
        /// The Hashtable indexer returns null for an absent key, giving false.
        /// </summary>
        bool IsToSkip(r_types t)
        {
            return (skipRecords[t] != null);
        }

        /// <summary>
        /// Layout: header, six zero option and reserved bytes, a 1-byte length, a 0 flag for 8-bit
        /// characters, each character narrowed to its low byte, and a 4-byte formula (length 2 plus
        /// two fixed bytes). Example: "IADRILLRS" has 9 characters, giving a 25-byte record with
        /// body length 21. All 25 bytes count toward the current sheet's adjustment.
        /// </summary>
        void EmitEXTERNNAME(string s)
        {
            byte[] exn = new byte[s.Length + 16];

            setTwoBytes((int)r_types.EXTERNNAME, exn, 0);
            setTwoBytes(exn.Length - 4, exn, 2);

            setTwoBytes(0x0000, exn, 4);
            setTwoBytes(0x0000, exn, 6);
            setTwoBytes(0x0000, exn, 8);

            exn[10] = (byte)s.Length;
            exn[11] = 0;

            // no byte options
            int pos = 12;
            for (int i = 0; i < s.Length; i++)
            {
                exn[pos++] = (byte)s[i];
            }

            // the fmla data for the external name
            exn[pos++] = 0x02;
            exn[pos++] = 0x00;
            exn[pos++] = 0x1C;
            exn[pos++] = 0x17;

            this._out(exn);

            this.Adjust(exn.Length);

        }


        /// <summary>
        /// Always 8 bytes, all counted in the adjustment because nothing from the input is
        /// replaced.
        /// </summary>
        void EmitSUPBOOK_Addins()
        {

            byte[] sup = new byte[8];

            setTwoBytes((int)r_types.SUPBOOK, sup, 0);
            setTwoBytes(4, sup, 2);

            setTwoBytes(0x0001, sup, 4);
            setTwoBytes(0x3A01, sup, 6);

            this._out(sup);
            this.Adjust(sup.Length);

        }

        /// <summary>
        /// The body is the sheet count followed by 0x0401. When called while c is SUPBOOK, the
        /// record stands in for the uncopied original, so its 8 bytes are not counted; otherwise
        /// they are added.
        /// </summary>
        void Emit_AdjustSUPBOOK_Internal(int scount)
        {
            byte[] sup = new byte[8];

            setTwoBytes((int)r_types.SUPBOOK, sup, 0);
            setTwoBytes(4, sup, 2);

            setTwoBytes(scount, sup, 4);
            setTwoBytes(0x0401, sup, 6);

            this._out(sup);

            // if we are updating a SUPBOOK record DO NOT Adjust
            // the output record position!

            if (c != r_types.SUPBOOK)
            {
                this.Adjust(sup.Length);
            }
        }

        /// <summary>
        /// Called only on the path without an existing add-in SUPBOOK. For an existing EXTERNSHEET,
        /// the record is rebuilt 6 bytes longer with one extra entry, and the original's length is
        /// subtracted because it is not copied. Otherwise a new 18-byte record is made. Example: 3
        /// entries give a 20-byte body and a 30-byte record, with the new entry at offsets 24-29
        /// and the count raised to 4.
        /// </summary>
        void Emit_AdjustEXTERNSHEET()
        {
            byte[] es;

            int xb_count = 2;

            if (c == r_types.EXTERNSHEET)
            {
                es = new byte[len_record + 4 + 6];
                xb_count = asInt(record[0], record[1]);

                // the 23, 8, 0,<record> is there - copy the et over

                Array.Copy(record, 0, es, 4, len_record);

                // now append 006, 000, 000, 001, 000, 000, for each sheet in WB
                int spos = 6;
                // Existing 6-byte entries start at array offset 6, and each one's first field is
                // set to 1. On this path the add-in SUPBOOK is emitted right after COUNTRY, ahead
                // of the SUPBOOK handled by the caller.
                for (int i = 0; i < xb_count; i++)
                {
                    setTwoBytes(0x0001, es, spos);
                    spos += 6;
                }

                // shorten idoutrecbytes to adjust to new length
                this.Adjust(-(len_record + 4));

                // now append
                // EXTERNALSHEET data extension for the REF25 structure
                // Reference to WorkbookGlobals externsheet

                int ne = xb_count * 6 + 2 + 4;

                setTwoBytes(0x0000, es, ne);  // externbook ix
                setTwoBytes(65534, es, ne + 2);   // itab 
                setTwoBytes(65534, es, ne + 4);   //itab


                // and adjust xb_count
                xb_count += 1;
            }
            else
            {
                // Two entries: (0, 65534, 65534) at offset 6 and (1, 0, 0) at offset 12, giving a
                // 14-byte body.
                es = new byte[18];

                setTwoBytes(0x0000, es, 6);
                setTwoBytes(65534, es, 8);   // itab 
                setTwoBytes(65534, es, 10);   //itab
                setTwoBytes(0x1, es, 12);
                setTwoBytes(0x0000, es, 14);
                setTwoBytes(0x0000, es, 16);
            }

            // Count and header fields are set last so both branches share them. Adding the whole
            // record, after the earlier subtraction, nets 6 bytes for an extended EXTERNSHEET.
            setTwoBytes(xb_count, es, 4);

            setTwoBytes((int)r_types.EXTERNSHEET, es, 0);
            setTwoBytes(es.Length - 4, es, 2);

            this._out(es);

            this.Adjust(es.Length);

        }

        /// <summary>
        /// Writes a 26-byte FORMULA record, then its formula bytes as a second array, with a length
        /// field that covers both. The formula is a reference to EXTERNNAME index xname_index, then
        /// the strings aref, cvalue, rname and param_s, then four closing bytes. Example: string
        /// lengths 10, 5, 6 and 4 give a 48-byte formula and a body length of 70.
        /// </summary>
        void EmitFORMULA(int row, int col, int xname_index, string aref,
            string cvalue, string rname, string param_s, int xf_index)
        {
            byte[] frec = new byte[4 + 2 + 4 + 2 + 8 + 2 + 4];
            // 04 06
            // length
            // row 2
            // col 2
            // XF index 2
            // FORMULA VALUE 8 bytes
            // Resulttype 2 byte 65535
            // Flags 2 binary of 0
            // chn 4 binary of 0
            // length of formula 2 bytes  00 00

            setTwoBytes((int)r_types.FORMULA, frec, 0);
            setTwoBytes(0, frec, 2);

            setTwoBytes(row, frec, 4);
            setTwoBytes(col, frec, 6);

            setTwoBytes(xf_index, frec, 8);

            frec[10] = 0;
            frec[11] = 0;
            frec[12] = 0;
            frec[13] = 0;
            frec[14] = 0;
            frec[15] = 0;

            // Bytes 10-15 stay zero and 16-17 hold 0xFFFF. In BIFF8 this value pattern marks a
            // string result, whose text comes from the STRING record written straight after.
            setTwoBytes(0xFFFF, frec, 16);

            setTwoBytes(0, frec, 18);

            setFourBytes(0, frec, 20);

            setTwoBytes(0, frec, 24);

            // 7 bytes of name reference and 4 closing bytes, plus each string's characters; the 12
            // added next covers the four 3-byte string prefixes, 23 bytes more than the total
            // string length in all.
            int flength = 7 + 4
                + aref.Length + cvalue.Length + rname.Length + param_s.Length;

            //  4 x 0x17 indicators with their lengths
            flength += 12;

            byte[] chunk = new byte[flength];

            chunk[0] = 57;  // NameX defined and entered as

            // reserved 00 00
            chunk[1] = 0x00;
            chunk[2] = 0x00;

            // Bytes 1-2 and 5-6 stay zero around the 2-byte EXTERNNAME index at bytes 3-4.
            setTwoBytes(xname_index, chunk, 3);

            chunk[5] = 0x00;
            chunk[6] = 0x00;

            // Now the aref, cvalue, rname and param strings
            int cpos = 7;

            // and the values for the URLish
            chunk[cpos++] = 0x17; // string with no options short flags
            // Each string is 0x17, a 2-byte little-endian length, then one byte per character
            // holding the char's low byte.
            setTwoBytes(aref.Length, chunk, cpos); cpos += 2;
            for (int i = 0; i < aref.Length; i++)
            {
                chunk[cpos++] = (byte)aref[i];
            }

            chunk[cpos++] = 0x17; // string with no options short flags
            setTwoBytes(cvalue.Length, chunk, cpos); cpos += 2;
            for (int i = 0; i < cvalue.Length; i++)
            {
                chunk[cpos++] = (byte)cvalue[i];
            }

            chunk[cpos++] = 0x17; // string with no options short flags
            setTwoBytes(rname.Length, chunk, cpos); cpos += 2;
            for (int i = 0; i < rname.Length; i++)
            {
                chunk[cpos++] = (byte)rname[i];
            }

            chunk[cpos++] = 0x17; // string with no options short flags
            setTwoBytes(param_s.Length, chunk, cpos); cpos += 2;
            for (int i = 0; i < param_s.Length; i++)
            {
                chunk[cpos++] = (byte)param_s[i];
            }


            chunk[cpos++] = 0x42; // ptgStr - we are at the and of the formula chain 
            chunk[cpos++] = 0x05; // followed by the shortstring

            setTwoBytes(255, chunk, cpos);

            // Formula length at offset 24, then the record length: 26 plus the chunk length, minus
            // the 4 header bytes.
            setTwoBytes(chunk.Length, frec, 24);

            setTwoBytes(frec.Length + chunk.Length - 4, frec, 2);

            this._out(frec);
            this._out(chunk);

            // Both parts are new bytes, so both count toward the current sheet's adjustment.
            this.Adjust(frec.Length);
            this.Adjust(chunk.Length);

        }

        /// <summary>
        /// Layout: header, 2-byte character count, a 0 flag for 8-bit characters, and one low byte
        /// per character. Example: a 6-character value gives 13 bytes with body length 9.
        /// </summary>
        void EmitSTRING(string s)
        {

            byte[] fs = new byte[s.Length + 2 + 1 + 4];

            setTwoBytes((int)r_types.STRING, fs, 0);
            setTwoBytes(fs.Length - 4, fs, 2);

            setTwoBytes(s.Length, fs, 4);

            fs[6] = 0;

            // no byte options
            int pos = 7;
            for (int i = 0; i < s.Length; i++)
            {
                fs[pos++] = (byte)s[i];
            }


            this._out(fs);
            this.Adjust(fs.Length);
        }


        /// <summary>
        /// Rewrites each held INDEX or EXTSST body at its stored output position; the arrays were
        /// already copied out unchanged when read. Clearing the held records and DBCELL_Records
        /// afterwards starts the next sheet empty.
        /// </summary>
        void EmitPendingUpdates()
        {

            foreach (NewRecordEntry rec in updateRecords)
            {
                long rec_at = rec.p;

                switch (rec.t)
                {

                    case r_types.INDEX:
                        AdjustIndex(rec.b);
                        break;
                    case r_types.EXTSST:
                        AdjustExtSst(rec.b);
                        break;
                    default:
                        break;
                }

                // write out
                _out(rec.b, rec_at);
            }

            updateRecords.Clear();
            DBCELL_Records.Clear();

            firstROW_at = 0;
        }

        /// <summary>
        /// BOUNDSHEET i receives BOFs[i + 1], because entry 0 is WorkbookGlobals, written into its
        /// first 4 body bytes in place. The loop also stops at the capacity of BOFs.
        /// </summary>
        void EmitFinalPendingUpdates()
        {

            // fixup BOUNDSHEET
            for (int i = 0; i < BOUNDSHEET_Records.Count && i + 1 < BOFs.Length; i++)
            {
                NewRecordEntry er = (NewRecordEntry)BOUNDSHEET_Records[i];
                long rec_at = er.p;

                setFourBytes((int)BOFs[i + 1], er.b, 0);

                // write out
                _out(er.b, rec_at);
            }
        }

        /// <summary>
        /// Writes at an absolute position, growing b first; a position below b_pos overwrites bytes
        /// already written.
        /// </summary>
        void _out(byte[] x, long at)
        {
            EnsureOutCapacity(at + x.Length);
            Array.Copy(x, 0, b, at, x.Length);
        }

        /// <summary>
        /// Grows to at least needed and at least twice the current size, capped at int.MaxValue.
        /// Example: a 10000-byte buffer that needs 10500 grows to 20000.
        /// </summary>
        private void EnsureOutCapacity(long needed)
        {
            if (needed > b.Length)
            {
                long grown = Math.Max(needed, (long)b.Length * 2);
                Array.Resize(ref b, (int)Math.Min(grown, int.MaxValue));
            }
        }
        /// <summary>
        /// Appends at b_pos and advances it by the array's length.
        /// </summary>
        void _out(byte[] x)
        {
            _out(x, b_pos);
            b_pos += x.Length;
        }

        void _out_header()
        {
            if (b_h != null)
            {
                _out(b_h);
            }
        }

        void _out_record()
        {
            if (record != null && len_record != 0)
            {
                _out(record);
            }
        }

        /// <summary>
        /// Registers the link's first cell when it converts. The entry's text and XF index are
        /// filled later as LABEL or LABELSST records pass through _record.
        /// </summary>
        public bool needsConvertHLINK(byte[] b)
        {
            if (HandleHyperlink(b, out int row, out int col, out string repName, out string param))
            {
                _hlink_strings.Add(new HLINK_STRING(row, col));
                return true;
            }

            return false;
        }


        /// <summary>
        /// Row comes from bytes 0-1 and column from bytes 4-5, the first cell of the range, with
        /// option flags at byte 28. Only bodies of 32 bytes or more with both low flag bits set go
        /// further: an optional moniker block and 16 more bytes are skipped, and then a 4-byte byte
        /// count and UTF-16 text follow. Returns ConvertHRefs' result, and any exception while
        /// reading gives false.
        /// </summary>
        public static bool HandleHyperlink(byte[] b, out int row, out int col, out string repname_s, out string param_s)
        {
            repname_s = param_s = null;
            row = col = 0;

            if (b == null || b.Length < 32)
            {
                return false;
            }

            row = asInt(b[0], b[1]);
            col = asInt(b[4], b[5]);

            if ((b[28] & 3) == 3)
            {
                // 20 is decimal (0x14), so either bit 0x04 or bit 0x10 marks the moniker.
                bool hasMoniker = ((b[28] & 20) == 0) ? false : true;

                // data link
                string filename = null;
                try
                {
                    int rbcol = 32;

                    if (hasMoniker)
                    {
                        // have an URL Moniker to skip - this is never used in RS
                        // is always zero
                        int monik_len = RSParseBiff.asInt(b[rbcol], b[rbcol + 1], b[rbcol + 2], b[rbcol + 3]);
                        // Skips the 4-byte count field plus twice the count read from it.
                        rbcol += (monik_len * 2 + 4);
                    }

                    rbcol += 16; // clsid for Hyperlink objectstream

                    // The count is in bytes and includes a 2-byte terminator, so 40 bytes give 19
                    // characters. If asUnicodeString fails it returns null, ConvertHRefs then
                    // throws, and the catch below turns that into false.
                    int writeable_len = RSParseBiff.asInt(b[rbcol], b[rbcol + 1], b[rbcol + 2], b[rbcol + 3]);

                    // this bit has been tested for locationz=local and this string terminates in 00
                    filename = RSParseBiff.asUnicodeString(b, writeable_len / 2 - 1, rbcol + 4);

                    System.Console.WriteLine("Hyperlink url {0}", filename);

                    return (ConvertHRefs(filename, out repname_s, out param_s));
                }
                catch (Exception ex)
                {
                    System.Console.WriteLine("Exception {0}", ex.Message);
                    return false;
                }
            }

            return false;
        }

        /// <summary>
        /// Little-endian 16-bit value: asInt(0x09, 0x08) is 0x0809.
        /// </summary>
        public static int asInt(byte b1, byte b2)
        {
            int m1 = b1 & 0xff;
            int m2 = b2 & 0xff;
            return (m2 << 8 | m1);
        }
        /// <summary>
        /// Little-endian 32-bit value; a top byte of 0x80 or more yields a negative int.
        /// </summary>
        public static int asInt(byte b1, byte b2, byte b3, byte b4)
        {
            int m1 = asInt(b1, b2);
            int m2 = asInt(b3, b4);
            return (m2 << 16 | m1);
        }

        /// <summary>
        /// Low 16 bits, low byte first; 65534 gives 0xFE, 0xFF, and any higher bits are dropped.
        /// </summary>
        public static byte[] asTwoBytes(int i)
        {
            byte[] w = new byte[2];
            w[0] = (byte)(i & 0xFF);
            w[1] = (byte)((i & 0xFF00) >> 8);
            return w;
        }
        /// <summary>
        /// Low 32 bits as two little-endian 16-bit halves, low half first.
        /// </summary>
        public static byte[] asFourBytes(long i)
        {
            byte[] w = new byte[4];

            int i0 = (int)(i & 0xFFFF);
            int i1 = (int)((i & 0xFFFF0000) >> 16);
            setTwoBytes(i0, w, 0);
            setTwoBytes(i1, w, 2);
            return w;
        }

        /// <summary>
        /// Writes in place at pos; target needs room for two bytes there.
        /// </summary>
        public static void setTwoBytes(int i, byte[] target, int pos)
        {
            byte[] b2 = asTwoBytes(i);
            target[pos] = b2[0];
            target[pos + 1] = b2[1];
        }

        public static void setFourBytes(int i, byte[] target, int pos)
        {
            byte[] b4 = asFourBytes(i);
            target[pos] = b4[0];
            target[pos + 1] = b4[1];
            target[pos + 2] = b4[2];
            target[pos + 3] = b4[3];
        }

        /// <summary>
        /// Copies length UTF-16LE code units, 2 bytes each, from pos. A range outside d or a
        /// negative length is caught, printed, and gives null.
        /// </summary>
        public static string asUnicodeString(byte[] d, int length, int pos)
        {
            // of len_string as unicode
            try
            {
                byte[] s = new byte[length * 2];
                Array.Copy(d, pos, s, 0, length * 2);

                UnicodeEncoding ue = new UnicodeEncoding();

                return ue.GetString(s);
            }

            catch (Exception ex)
            {
                System.Console.WriteLine("As String exception {0}", ex.Message);
            }
            return null;
        }

        /// <summary>
        /// A 1-byte count, then one char per byte; pos moves past the count and the characters.
        /// </summary>
        public static string as8BitString(byte[] d, ref int pos)
        {
            int c = d[pos];
            pos += 1;
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < c; i++)
            {
                sb.Append((char)d[pos]);
                pos += 1;
            }
            return sb.ToString();
        }
        /// <summary>
        /// A 2-byte count, then one char per byte with no flag byte; pos moves past both.
        /// </summary>
        public static string asBiff8String(byte[] d, ref int pos)
        {
            int ln = RSParseBiff.asInt(d[pos], d[pos + 1]);

            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < ln; i++)
            {
                sb.Append((char)d[pos + i + 2]);
            }
            pos += 2 + ln;
            return sb.ToString();
        }

        /// <summary>
        /// Extract String from bound sheet according to the spec TableStructure is 
        ///
        /// cch  (1 byte)
        /// grBit (1 byte)
        /// rgch ( 1  or 2  bytes * cch)
        /// 
        /// </summary>
        /// <param name="d">The bytes of the BoundSheet</param>
        /// <param name="pos">The position of the 1 byte length</param>
        /// <returns>The name of the bound sheet</returns>
        public static string asSheetNameString(byte[] d, int pos)
        {
            // according to the spec TableStructure is 
            //
            // cch  (1 byte)
            // grBit (1 byte)
            // rgch ( 1  or 2  bytes * cch)

            int slen = d[pos];
            pos += 1;
            int b0 = d[pos];
            pos += 1;

            // Flag bit 0 set means 2 bytes per character, decoded as UTF-16LE; otherwise each byte
            // is one char.
            if ((b0 & 0x01) == 1)
            {
                byte[] s = new byte[slen * 2];
                Array.Copy(d, pos, s, 0, slen * 2);

                UnicodeEncoding ue = new UnicodeEncoding();
                pos += slen * 2;
                return ue.GetString(s);
            }
            else
            {
                StringBuilder sb = new StringBuilder();
                for (int i = 0; i < slen; i++)
                {
                    sb.Append((char)d[pos + i]);
                }
                pos += slen;
                return sb.ToString();
            }
        }

        /// <summary>
        /// Example: bytes 03 00 00 followed by 'a', 'b', 'c' at pos 6 return "abc" and move pos to
        /// 12.
        /// </summary>
        public static string asUnicodeString16(byte[] d, ref int pos)
        {
            // According to the spec TableStructure is
            // CCH (2 bytes)
            // reserved as B0
            // rgch (CCH or CCH*2) depending on b0 & 0x01 of B0

            int ln = asInt(d[pos], d[pos + 1]);

            int b0 = d[pos + 2];

            if ((b0 & 0x01) == 1)
            {
                byte[] s = new byte[ln * 2];
                Array.Copy(d, pos + 3, s, 0, ln * 2);

                UnicodeEncoding ue = new UnicodeEncoding();

                pos = pos + 3 + ln * 2;
                return ue.GetString(s);
            }
            else
            {
                StringBuilder sb = new StringBuilder();
                for (int i = 0; i < ln; i++)
                {
                    sb.Append((char)d[pos + i + 3]);
                }
                pos = pos + 3 + ln;
                return sb.ToString();
            }
        }

        /// <summary>
        /// Returns the position just past the string without decoding it: 3 header bytes plus ln
        /// bytes, or 2·ln when flag bit 0 is set.
        /// </summary>
        public static int skipUnicodeString16(byte[] d, int pos)
        {

            int ln = asInt(d[pos], d[pos + 1]);
            int ccb = d[pos + 2];
            if ((ccb & 0x01) == 0x01)
            {
                return pos + 3 + ln * 2;
            }
            return pos + 3 + ln;
        }

        // Convert RS URIS 
        static string[] _notInterestedParams = new string[] { "rc:", "rs:" };

        /// <summary>
        /// Accepts only text containing "ReportServer" (case-sensitive) that yields a non-empty
        /// report name. The name is the text after '?' up to the next '&amp;', and each later
        /// '&amp;' parameter not starting with "rc:" or "rs:" is appended to param_s followed by
        /// ';'. Example:
        /// "ReportServer?/Sales/Summary&amp;rs:Command=Render&amp;Region=North&amp;Top=5" gives
        /// "/Sales/Summary" and "Region=North;Top=5;".
        /// </summary>
        private static bool ConvertHRefs(string ss, out string repname_s, out string param_s)
        {
            System.Globalization.CultureInfo ci = IAEngine.IAEngine.LocalCultureInfo;
            string aver = IAEngine.IAEngine.ApplicationVersion;
            System.Globalization.TextInfo ti = ci.TextInfo;
            string lstsep = ti.ListSeparator;
            System.Globalization.NumberFormatInfo nf = ci.NumberFormat;
            string sep = nf.NumberDecimalSeparator;

            repname_s = param_s = null;

            if (ss.IndexOf("ReportServer") > -1)
            {
                StringBuilder repname = new StringBuilder();
                StringBuilder param = new StringBuilder();

                for (int i = 0; i < ss.Length; i++)
                {
                    if (ss[i] == '?')
                    {
                        i += 1;
                        while (i < ss.Length && ss[i] != '&')
                        {
                            repname.Append(ss[i++]);
                        }
                    }
                    if (i < ss.Length && ss[i] == '&')
                    {
                        i += 1;
                        bool uninteresting = false;
                        foreach (string ignore in _notInterestedParams)
                        {
                            // The prefixes are compared case-sensitively at the text just after
                            // '&'. A skipped parameter's characters are then passed over one at a
                            // time by the outer loop until the next '&'.
                            if (ss.Substring(i).StartsWith(ignore))
                            {
                                uninteresting = true;
                                break;
                            }
                        }
                        if (!uninteresting)
                        {
                            while (i < ss.Length && ss[i] != '&')
                            {
                                param.Append(ss[i++]);
                            }
                            param.Append(';');
                            // step back so the next '&' is seen by the loop
                            i -= 1;
                        }
                    }
                }
                // Text with "ReportServer" but no '?', or with nothing between '?' and the next
                // '&', returns false with both outputs null.
                if (repname.Length > 0)
                {
                    repname_s = repname.ToString();
                    param_s = param.ToString();
                    return true;
                }
            }
            return false;
        }



    }
}
