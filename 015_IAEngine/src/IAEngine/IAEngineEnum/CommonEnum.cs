namespace IAEngine.IAEngineEnum
{
    /// <summary>
    /// Codes below 101 are exceptions grouped by operation; codes from 101 up are general errors.
    /// The numbers may be stored or sent elsewhere, so existing values must never change.
    /// </summary>
    public enum IAExceptionCodes : int
    {
        IA_TXT_EX_AXESMOVE = 1,
        IA_TXT_EX_AXESCHANGE = 2,
        IA_TXT_EX_MDX1 = 3,
        IA_TXT_EX_MDX2 = 4,
        IA_TXT_EX_MDX3 = 5,
        IA_TXT_EX_DIMACCESS = 6,
        IA_TXT_EX_DIMS = 7,
        IA_TXT_EX_CONN = 8,
        IA_TXT_EX_CATLOG = 9,
        IA_TXT_EX_CUBE = 10,
        IA_TXT_EX_CUBES = 11,
        IA_TXT_EX_HIER = 12,
        IA_TXT_EX_LEVELS = 13,
        IA_TXT_EX_PROPS = 14,
        IA_TXT_EX_MEMBS = 15,
        IA_TXT_EX_SESS = 16,
        IA_TXT_EX_CMD = 17,
        IA_TXT_EX_RESAS = 18,
        IA_TXT_EX_RESA = 19,
        IA_TXT_EX_RESDIM = 20,
        IA_TXT_EX_RESMEM = 21,
        IA_TXT_EX_RESCORD = 22,
        IA_TXT_EX_RESGRID = 23,
        IA_TXT_EX_RESVAL = 24,
        IA_TXT_EX_RESFVAL = 25,
        IA_TXT_EX_DCELL = 26,
        IA_TXT_EX_DFLD = 27,
        IA_TXT_EX_DREC = 28,
        IA_TXT_EX_HIERACCESS = 29,
        IA_TXT_EX_MEMACCESS = 30,
        IA_TXT_EX_DRILL = 31,
        IA_TXT_EX_CLONE = 32,
        IA_TXT_EX_LOGIN = 33,
        IA_TXT_EX_CATS = 34,
        IA_TXT_EX_LEVEL = 35,
        IA_TXT_ERR_INDX = 101,
        IA_TXT_ERR_BOUNDS = 102,
        IA_TXT_ERR_NOIMP = 103,
        IA_TXT_ERR_BADENUM = 104,
        IA_TXT_ERR_BADAXIS = 105,
        IA_TXT_ERR_ORPHAN = 106,
        IA_TXT_EX_XMLOUT = 107,
        IA_TXT_EX_XMLIN = 108,
        IA_TXT_ERR_MISSING_DIM = 109,
        IA_TXT_ERR_MISSING_MEM = 110,
        IA_TXT_ERR_MISSING_CUBE = 111,
        IA_TXT_EX_STOREDIR = 112,
        IA_TXT_EX_WRITESTORE = 113,
        IA_TXT_EX_READSTORE = 114,
        IA_TXT_EX_READSTOREFILE = 115,
        IA_TXT_EX_MAKESTOREFILE = 116,
        IA_TXT_ERR_BADSTORE = 117,
        IA_TXT_EX_BADDELETE = 118,
        IA_TXT_EX_BADMOVE = 119,
        IA_TXT_EX_SETVAL = 120,
        IA_TXT_EX_GRIDPROP = 121,
        IA_TXT_ERR_BADDIMNAME = 122,
        IA_TXT_EX_CELLPROP = 123,
        IA_TXT_EX_MDX4 = 124,
        IA_TXT_EX_UPDATE = 125,
        IA_TXT_EX_CUBEPROP = 126,
        IA_TXT_ERR_NOCUBE = 127,
        IA_TXT_ERR_NULL = 128,
        IA_TXT_EX_LXML = 129,
        IA_TXT_ERR_NOSERVER = 130,
        IA_TXT_EX_REMOTING = 131,
        IA_TXT_EX_SERV = 132,
        IA_TXT_EX_SRCPROPS = 133,
        IA_TXT_ERR_BADFILEFORMAT = 134,
        IA_TXT_ERR_BADFIELD = 135,
        IA_TXT_EX_SET = 136,
        IA_TXT_EX_MDXFNS = 137,
        IA_TXT_EX_XLSERV = 138,
        IA_TXT_EX_RS1 = 139,
        IA_TXT_EX_RSLXLML = 140,
        IA_TXT_ERR_MDX_TOO_LONG = 141,
        IA_TXT_ERR_XML_LOAD_CONVERT_ERR = 142,
        IA_DIM_ERR_MISSING_MEM_DIMSEL = 143,
        IA_TXT_EX_REPORTER = 144,
        VBRichTextError = 145
    }

    /// <summary>
    /// Axis numbers with display text kept in Description attributes. The filter is axis 0 and
    /// columns start at 1; NO_AXIS is -1, so these values are not zero-based indexes into an axes
    /// collection.
    /// </summary>
    public enum IAAxisConstants : int
    {
        [System.ComponentModel.Description("No Axis")]
        NO_AXIS = -1,
        [System.ComponentModel.Description("Slicer/Filter")]
        AXIS_FILTER = 0,
        [System.ComponentModel.Description("Columns")]
        AXIS_COLUMNS = 1,
        [System.ComponentModel.Description("Rows")]
        AXIS_ROWS = 2,
        [System.ComponentModel.Description("Pages")]
        AXIS_PAGES = 3,
        [System.ComponentModel.Description("Sections")]
        AXIS_SECTIONS = 4,
        [System.ComponentModel.Description("Chapters")]
        AXIS_CHAPTERS = 5,
        /// <summary>
        /// Acts as a count of the axis values above it (0 to 5), not as a real axis.
        /// </summary>
        [System.ComponentModel.Description("Number Of")]
        AXIS_NUMBEROF = 6
    }
    public enum IAFilterTypeConstants : int
    {
        FILTERTYPE_NONE = -1,
        FILTERTYPE_TOPCOUNT = 0,
        FILTERTYPE_BOTTOMCOUNT = 1,
        FILTERTYPE_TOPPERCENT = 2,
        FILTERTYPE_BOTTOMPERCENT = 3,
        FILTERTYPE_TOPSUM = 4,
        FILTERTYPE_BOTTOMSUM = 5,
        /// <summary>
        /// INCL and EXCL say whether the limit values count as part of the range; the BETWEEN types
        /// use both limit values.
        /// </summary>
        FILTERTYPE_ABOVE_INCL = 6,
        FILTERTYPE_BELOW_INCL = 7,
        FILTERTYPE_BETWEEN_INCL = 8,
        FILTERTYPE_ABOVE_EXCL = 9,
        FILTERTYPE_BELOW_EXCL = 10,
        FILTERTYPE_BETWEEN_EXCL = 11
    }
    public enum IASortTypeConstants : int
    {
        SORTTYPE_NONE = -1,
        SORTTYPE_ASC = 0,
        SORTTYPE_DESC = 1,
        /// <summary>
        /// BASC and BDESC are the sorts that break the hierarchy, unlike ASC and DESC, which keep
        /// it.
        /// </summary>
        SORTTYPE_BASC = 2,
        SORTTYPE_BDESC = 3
    }




    /// <summary>
    /// values of the MDLEVEL_ types define the types of levels in a hierarchy.
    /// If REGULAR (the default) then the level represents the members of the underlying hierarchy.
    /// If ALL, then this level has no child members.
    /// If CALCULATED then this level contains nothing more than calculated
    /// members (see IAUserCommand.IAProperties.LEVEL_NUMBER)
    /// The TIME types indicated a range of time related dimension levels. (YEARS...)
    /// </summary>
    public enum IALevelTypes : int
    {
        /// <summary>
        /// UNKNOWN and REGULAR share the value 0, so converting 0 to a name cannot tell them apart.
        /// </summary>
        MDLEVEL_TYPE_UNKNOWN = 0x0000,
        MDLEVEL_TYPE_REGULAR = 0x0000,
        MDLEVEL_TYPE_ALL = 0x0001,
        MDLEVEL_TYPE_CALCULATED = 0x0002,
        /// <summary>
        /// Every time level type carries bit 0x0004; test with (value &amp; MDLEVEL_TYPE_TIME) !=
        /// 0. For example, YEARS is 0x0014 = 0x0010 | 0x0004.
        /// </summary>
        MDLEVEL_TYPE_TIME = 0x0004,
        MDLEVEL_TYPE_RESERVED1 = 0x0008,
        MDLEVEL_TYPE_TIME_YEARS = 0x0014,
        MDLEVEL_TYPE_TIME_HALF_YEAR = 0x0024,
        MDLEVEL_TYPE_TIME_QUARTERS = 0x0044,
        MDLEVEL_TYPE_TIME_MONTHS = 0x0084,
        MDLEVEL_TYPE_TIME_WEEKS = 0x0104,
        MDLEVEL_TYPE_TIME_DAYS = 0x0204,
        /// <summary>
        /// HOURS is 0x0304, which sets the DAYS bit 0x0200 and also 0x0100, so testing a single bit
        /// cannot tell hours from days or weeks; compare the whole value instead.
        /// </summary>
        MDLEVEL_TYPE_TIME_HOURS = 0x0304,
        MDLEVEL_TYPE_TIME_MINUTES = 0x0404,
        MDLEVEL_TYPE_TIME_SECONDS = 0x0804,
        MDLEVEL_TYPE_TIME_UNDEFINED = 0x1004
    }

    public enum IAMemberTypes : int
    {
        MDMEMBER_TYPE_UNKNOWN = 0,
        MDMEMBER_TYPE_REGULAR = 1,
        MDMEMBER_TYPE_ALL = 2,
        MDMEMBER_TYPE_MEASURE = 3,
        MDMEMBER_TYPE_FORMULA = 4,
        MDMEMBER_TYPE_RESERVE1 = 5,
        MDMEMBER_TYPE_RESERVE2 = 6,
        MDMEMBER_TYPE_RESERVE3 = 7,
        MDMEMBER_TYPE_RESERVE4 = 8,
        /// <summary>
        /// Client-side measure and subtotal types sit at 256 and up, well clear of the provider
        /// codes 0 to 8.
        /// </summary>
        MDMEMBER_TYPE_LOCAL_MEASURE = 256,
        MDMEMBER_TYPE_SUBTOTAL = 257
    }
    /// <summary>
    /// If a member is a MEASURE (MDMEMBER_TYPE_MEASURE or MY_TYPE_LOCAL_MEASURE), this column contains the
    /// aggregate function for the measure. Possible values are:
    /// MDMEASURE_AGGR_UNKNOWN   = 0,
    /// MDMEASURE_AGGR_SUM       = 1,
    /// MDMEASURE_AGGR_COUNT     = 2,
    /// MDMEASURE_AGGR_MIN       = 3,
    /// MDMEASURE_AGGR_MAX       = 4,
    /// MDMEASURE_AGGR_AVG       = 5,
    /// MDMEASURE_AGGR_VAR       = 6,
    /// MDMEASURE_AGGR_STD       = 7,
    /// MDMEASURE_AGGR_CALCULATED = 127,
    /// Otherwise, this column contains row values.
    /// </summary>
    public enum IAMeasureAggrTypes : int
    {
        MDMEASURE_AGGR_UNKNOWN = 0,
        MDMEASURE_AGGR_SUM = 1,
        MDMEASURE_AGGR_COUNT = 2,
        MDMEASURE_AGGR_MIN = 3,
        MDMEASURE_AGGR_MAX = 4,
        MDMEASURE_AGGR_AVG = 5,
        MDMEASURE_AGGR_VAR = 6,
        MDMEASURE_AGGR_STD = 7,
        MDMEASURE_AGGR_CALCULATED = 127
    }
    public enum IAMemberPropertyTypes : int
    {
        MEMPROP_CAPTION = 1
    }
    public enum IAPropTypes : int
    {
        MDPROP_MEMBER = 1,
        MDPROP_CELL = 2,
        MDPROP_USERDEFINED0 = 22

    }
    public enum IADimTypes : int
    {
        MD_DIMTYPE_UNKNOWN = 0,
        MD_DIMTYPE_TIME = 1,
        MD_DIMTYPE_MEASURE = 2,
        MD_DIMTYPE_OTHER = 3,
        MD_DIMTYPE_KPI = 4
    }

    public enum IAAllocationConstants : int
    {
        /// <summary>
        /// Ways to spread a value written to an aggregate cell down over its cells. For example,
        /// allocating 100 over cells holding 10 and 30: EQUAL gives 50 each, WEIGHTED gives 25 and
        /// 75.
        /// </summary>
        EQUAL_ALLOCATION = 0,	//Allocates an equal amount of data to each 
        //cell found in the corresponding subcube 
        //or dimension.
        EQUAL_INCREMENT = 1,    // Increases or decreases the value of each cell in 
        //the subcube or dimension by the same amount, so that 
        //the total of all changes equals the specified increment. 
        WEIGHTED_ALLOCATION = 2,// Each cell value changes in proportion to its existing
        //value divided into the sum of all the cells' existing values.
        WEIGHTED_INCREMENT = 3 // Each cell value changes either up or down in proportion
        //to its existing value divided into the sum of all the cells' existing values.
    };

    /// <summary>
    /// Bit flags, so one mask can hold several event types; each new value must be an unused power
    /// of two.
    /// </summary>
    public enum IAEventType : int
    {
        IA_EV_On_Structure_Change = 1,
        IA_EV_On_Dimension_Moved = 2,
        IA_EV_On_DimSelection_Change = 4,
        IA_EV_On_Execute = 8,
        IA_EV_On_Executing = 0x10,
        IA_EV_On_ExecutingMDX = 0x20,
        IA_EV_On_ExecuteMDX = 0x40,
        IA_EV_On_ReloadXML = 0x80		//Notify IACommand objects to reload XMLquery information
    }


    public enum IADataStatusConstants : int
    {
        /// <summary>
        /// A non-zero code means the cell value is unusable or partial; the codes begin at 12, and
        /// 1 to 11 are not used.
        /// </summary>
        IADataStatusOK = 0,
        IADataIsNull = 12,
        IADataTruncated = 13,
        IADataOverflow = 14,
        IADataPermissionDenied = 15,
        IADataConversionFailed = 16,
        IADataGeneralError = 17,
        IADataIntegrityViolation = 18,
        IADataPropNotSupported = 19,
        IADataValueIsInvalid = 20
    }

    public enum IACellPropConstants : int
    {
        /// <summary>
        /// Bit flags for choosing which cell properties to fetch; combine them with OR.
        /// </summary>
        CELLPROP_VALUE = 1,
        CELLPROP_FORMATTED_VALUE = 2,
        CELLPROP_FORMAT_STRING = 4,
        CELLPROP_FORE_COLOR = 8,
        CELLPROP_BACK_COLOR = 16,
        CELLPROP_FONT_FLAGS = 32,
        CELLPROP_FONT_NAME = 64,
        CELLPROP_FONT_SIZE = 128
    }

    public enum IADispInfoTypes : int
    {
        /// <summary>
        /// These flags sit in the upper 16 bits so they can share one word with other data in the
        /// lower bits.
        /// </summary>
        MDDISPINFO_DRILLED_DOWN = 0x00010000,
        MDDISPINFO_PARENT_SAME_AS_PREV = 0x00020000
    }

    public enum IA_DDLScopeConstants : int
    {
        IA_DDL_SCOPE_SELECT = 0,
        IA_DDL_SCOPE_GLOBAL = 1,
        IA_DDL_SCOPE_SESSION = 2,
        IA_DDL_SCOPE_USER = 3
    }//EndEnum

    public enum IA_DDLObjectTypeConstants : int
    {
        IA_DDL_OBJECT_CALCMEMBER = 1,
        IA_DDL_OBJECT_NAMEDSET = 2
    }//EndEnum

    public enum IA_DDLExpressionTypeConstants : int
    {
        IA_DDL_EXPRESSION_STRING = 1,
        IA_DDL_EXPRESSION_SET = 2
    }//EndEnum
}
