' Stand-in for the SAF framework's type library (Mellaria.SAF.SAFTypeLibNET), which cannot be had
' here. It holds only what the financial-report package uses: the interfaces that the business
' objects implement and call, and every enum member name that a file uses. The files name the same
' host member in their own words, so names for one thing share one value (see each group).
Namespace Mellaria.SAF.SAFTypeLibNET

    ''' <summary>
    ''' What a business object implements, and what the generic data object (mData) answers.
    ''' </summary>
    Public Interface ISAFObject
        ReadOnly Property SAFType As String
        ReadOnly Property IsValid As Boolean
        Function Execute(ByVal name As String, Optional ByRef params As SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object
        Function Init() As Boolean
        Function AddNew() As Boolean
        Function Update() As Boolean
        Function CancelUpdate() As Boolean
        Function Delete() As Boolean
        Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean
        Function FirstRec() As Boolean
        Function LastRec() As Boolean
        Function PrevRec() As Boolean
        Function NextRec() As Boolean
        ReadOnly Property Count As Integer
        Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean
        Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = 0) As Boolean
        Function ChangeStructure(ByVal newFields As ISAFFields) As Boolean
        ReadOnly Property LinkProperty As ISAFProperty
        Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object
        ReadOnly Property Fields As ISAFFields
        Property Field(ByVal pIndex As String) As Object
        Property Order As String
        Property Filter As String
        Property Query As String
        ReadOnly Property BOF As Boolean
        ReadOnly Property EOF As Boolean
        Property Bookmark As Object
        Property Attributes(ByVal index As ISAFObjectAttributeEnum) As Object
        Property Tag As Object
        Property SAFConnect As ISAFConnect
        Property Parent As ISAFObject
    End Interface

    ''' <summary>
    ''' The connection that the host assigns to a business object.
    ''' </summary>
    Public Interface ISAFConnect
        ReadOnly Property Parent As ISAFServer
        Function GetISAFObjectImpl() As ISAFObject
        Function ExecuteSQL(ByVal sql As String, Optional ByVal mode As SQLExecuteEnum = SQLExecuteEnum.NoReturn) As Object
        ''' <param name="level">0, SAF_UO_GLOBAL and SAFOptionLevel_Global all name the global level.</param>
        ''' <param name="saveDefault">Passed as False by every caller; the stand-in does not use it.</param>
        Function GetOption(ByVal level As Integer, ByVal section As String, ByVal key As String, Optional ByVal defaultValue As Object = Nothing, Optional ByVal saveDefault As Boolean = False) As Object
        Function GetUserOption(ByVal level As Integer, ByVal section As String, ByVal key As String, Optional ByVal defaultValue As Object = Nothing, Optional ByVal saveDefault As Boolean = False) As Object
    End Interface

    ''' <summary>
    ''' The server behind a connection (ISAFConnect.Parent).
    ''' </summary>
    Public Interface ISAFServer
        Function newISAFParams() As SAFParamsTypeLib.ISAFParams
        Function Translate(ByVal key As String, Optional ByVal sourceLanguage As SAFLanguageEnum = SAFLanguageEnum.SAFLanguageEnumDefault, Optional ByVal targetLanguage As SAFLanguageEnum = SAFLanguageEnum.sysSAFCurrentLanguage) As String
    End Interface

    Public Interface ISAFFields
        Sub Clear()
        Function newField() As ISAFField
        Sub Add(ByVal field As ISAFField)
    End Interface

    Public Interface ISAFField
        Property Name As String
        Property FType As SAFDataType
        Property Size As Integer
        Property Attributes(ByVal attribute As ISAFFieldAttributeEnum) As Boolean
        Property IndexType As IndexTypeEnum
        Property LinkObject As String
        Property LinkAttributes As LinkAttributeEnum
        Property LinkQuery As String
        ReadOnly Property LinkProperty As ISAFProperty
    End Interface

    Public Interface ISAFProperty
        Property Name As String
        Property Value As Object
    End Interface

    ''' <summary>
    ''' The business objects call these on mData as COM's property Let; they are plain writes here.
    ''' </summary>
    Public Module ISAFObjectLet
        <System.Runtime.CompilerServices.Extension>
        Public Sub let_Field(ByVal obj As ISAFObject, ByVal pIndex As String, ByVal value As Object)
            obj.Field(pIndex) = value
        End Sub

        <System.Runtime.CompilerServices.Extension>
        Public Sub let_Attributes(ByVal obj As ISAFObject, ByVal index As ISAFObjectAttributeEnum, ByVal value As Object)
            obj.Attributes(index) = value
        End Sub
    End Module

    ' The object attributes, grouped by their place in the business objects' common template.
    Public Enum ISAFObjectAttributeEnum
        ' The index definition.
        OARecordSortOrder = 1 : SAFClusterFields = 1 : attrGetStructure = 1
        saObjClusterData = 1 : saObjAttClusteredFields = 1 : SAF_ATTR_OBJ_CLUSTEREDINDEX = 1
        OBJECT_CLUSTERED_INDEX = 1 : SAF_CLUSTEREDFIELD = 1 : SAFHELPATTRIBUTES = 1
        sofaLinkParams = 1 : ClusteredIndex = 1 : SAFAttr_CreateParams = 1
        SAFObjectAttributeEnumClusterIndex = 1 : SAFObjectClusterBy = 1
        sysSAFClusteredIndexField = 1 : ISAFObjectIndexes = 1 : sdObjectIndexInfo = 1
        ' The dependent objects: rows of object, key field and flag.
        OADeleteLink = 2 : attrGetCustomAttributesStructure = 2 : saObjLinkContainer = 2
        saObjAttSubItems = 2 : SAF_CUSTOM_9 = 2 : SAF_RULES = 2 : SAFHELPRELATIONSHIPS = 2
        sofaLinks = 2 : FieldListOToM = 2 : SAFObjectAttributeEnumRelations = 2
        sysAllowDeleteLinks = 2 : sdObjectCustomRows = 2
        ' The first attribute that the objects answer with a fixed False.
        OAIsFile = 3 : SAFIsGroup = 3 : attrIsEmbedded = 3 : saObjReadOnly = 3
        saObjAttChangesCanBeRolledBack = 3 : SAF_ATTR_OBJ_ONLYSTORE = 3 : OBJECT_CUSTOMIZE = 3
        SAF_CREATEPARAMS = 3 : SAFPAGECHECK = 3 : sofaHasBookmark = 3 : ObjectLocked = 3
        SAFAttr_FORMDEFAULTLAYOUT = 3 : SAFObjectAttributeEnumDeferredDelete = 3
        SAFExportable = 3 : sysAllowDelete = 3 : ISAFObjectDynamicFields = 3
        sdObjectIsTransaction = 3
        ' The help or context number, or the True of an object that moves its rows.
        OAHelpContext = 4 : SAF_ATTR_OBJ_HELP_CONTEXT_ID = 4 : SAF_HELPCONTEXT = 4
        sofaHasMovingRow = 4 : MoveCustomEnable = 4 : SAFObjectAttributeEnumAllowedOps = 4
        sysWorkingCollectionID = 4
        ' The changed state that Update clears after a failed uniqueness check.
        SAF_ATTR_OBJ_VALID = 5 : SAFAttr_AllowUnlockRecord = 5
        SAFObjectAttributeEnumChanged = 5 : sysIsDirty = 5
        ' The second attribute that the objects answer with a fixed False.
        OAIsSystemObject = 6 : SAFIsStatic = 6 : attrIsLoggable = 6 : saObjNoInsert = 6
        saObjAttMaintainChildsSortIndex = 6 : SAF_ATTR_OBJ_NOMANAGERERRORS = 6
        OBJECT_DENY_PROPERTY_FILL = 6 : SAF_VERSIONCHECK = 6 : SAFSUBRECCHECK = 6
        sofaChanged = 6 : ObjectFreeze = 6 : SAFObjAttr_ISCOMMONLINEOBJECT = 6
        SAFObjectAttributeEnumStateful = 6 : SAFEditRestricted = 6 : sysAllowUpdate = 6
        ISAFObjectDynamicMethods = 6 : sdObjectHasStructure = 6
        ' Set before a dotted write: the data object saves its linked objects with the row.
        OAMultipleProp = 7 : attrModeParams = 7 : saObjNoValidate = 7
        saObjAttCanCascadeUpdate = 7 : SAF_ATTR_OBJ_FORCESETMEMBER = 7 : OBJECT_PROPAGATE = 7
        SAF_DBVISIBLE = 7 : SAFUSEOBJECTNOTATION = 7 : FieldPathAccessEnable = 7
        SAFAttr_REQUERY = 7 : SAFObjectAttributeEnumNoFire = 7 : SAFObjectDirtyBranchAfterSet = 7
        sysIgnoreSAFTypeChecking = 7 : ISAFObjectHideExceptions = 7
        sdObjectCurrentRowVariant = 7
        ' Reading it moves the current row one place down.
        sofaMovingRowObject = 8 : MoveNextCustomEnable = 8
        ' Reading it moves the current row one place up.
        sofaMovingRow = 9 : MovePrevCustomEnable = 9
        ' The error text that IsValid keeps.
        OAErrorDescription = 37 : SAFErrorDescription = 37 : attrValidateError = 37
        saObjErrorDescription = 37 : saObjAttErrorDescription = 37 : SAF_ATTR_OBJ_ERRORS = 37
        OBJECT_LAST_ERROR_MESSAGE = 37 : SAF_ERRORDESCRIPTION = 37 : sofaErrorDescription = 37
        ValidErrorDescription = 37 : SAFAttr_ValidateMessage = 37
        SAFObjectAttributeEnumLastErrCode = 37 : SAFObjectErrorDescription = 37
        sysErrorDescription = 37 : ISAFObjectError = 37 : sdObjectLastError = 37
    End Enum

    ' Each file's own field attribute names; the data object treats the required and mandatory ones
    ' as "must not be empty".
    Public Enum ISAFFieldAttributeEnum
        FACalculated = 1 : FANull = 2 : FARelated = 3 : FARequired = 4 : FAVolatile = 5
        SAFCalculated = 6 : SAFFreeValue = 7 : SAFNullable = 8 : SAFPaintInDetails = 9
        SAFPrintInEventsWindow = 10 : attrCalculated = 11 : attrMandatory = 12
        attrOnlyInsert = 13 : attrPrimaryKey = 14 : attrReadOnly = 15 : saFldCalculated = 16
        saFldLocked = 17 : saFldNoClone = 18 : saFldNoInsert = 19 : saFldNoModif = 20
        saAttCanBeNull = 21 : saAttCanNotModify = 22 : saAttIndexNotUnique = 23
        saAttMandatory = 24 : saAttSystem = 25 : SAF_ATTR_FLD_NOEDIT = 26
        SAF_ATTR_FLD_REQUIREDFIELD = 27 : SAF_ATTR_FLD_SYSTEM = 28 : SAF_ATTR_FLD_VALID = 29
        FIELD_COMPONENT_INDEX = 30 : FIELD_MANDATORY = 31 : FIELD_READONLY = 32
        FIELD_REASON = 33 : FIELD_VISIBLE = 34 : SAF_ALLOWNULL = 35 : SAF_ISKEY = 36
        SAF_ISMANUAL = 37 : SAF_ISNULLABLE = 38 : SAF_ISPROPNAME = 39 : SAFINVISIBLE = 40
        SAFPRIMARYKEY = 41 : SAFREADONLY = 42 : SAFVISIBLE = 43 : sfaNotnull = 44
        sfaPrivate = 45 : sfaProtected = 46 : sfaReadonly = 47 : sfaUnique = 48
        CreationFlag = 49 : Key = 50 : SysAdminPrivilege = 51 : UniqueValue = 52 : WriteOnce = 53
        SAFAttr_Hidden = 54 : SAFAttr_Mandatory = 55 : SAFAttr_PrimKey = 56 : SAFAttr_Rdonly = 57
        SAFAttr_UserModifiable = 58 : SAFFieldAttributeEnumHidden = 59
        SAFFieldAttributeEnumPrimary = 60 : SAFFieldAttributeEnumProtected = 61
        SAFFieldAttributeEnumRequired = 62 : SAFFieldCalculated = 63 : SAFFieldForSearch = 64
        SAFFieldKey = 65 : SAFFieldRequired = 66 : SAFFieldUpdatable = 67 : sysSAFHidden = 68
        sysSAFMandatory = 69 : sysSAFMandatoryIfSet = 70 : sysSAFOptional = 71
        sysSAFUniqueValue = 72 : ISAFFieldHistory = 73 : ISAFFieldIndex = 74
        ISAFFieldMustNotifyChanges = 75 : ISAFFieldNoSerialize = 76 : ISAFFieldSystem = 77
        sdFieldIndexContains = 78 : sdFieldIsEditable = 79 : sdFieldIsHidden = 80
        sdFieldIsPrimaryKey = 81 : sdFieldIsRequired = 82
    End Enum

    ' Each name has its own value; the hundreds give the kind of column (value \ 100).
    Public Enum SAFDataType
        ' Whole numbers.
        SAFInteger = 101 : SAFLong = 102 : typeInt16 = 103 : typeInt32 = 104 : saDTAutoInc = 105
        saDTInteger = 106 : saDTObjectID = 107 : SADTSmallInt = 108 : SAF_INT = 109
        SAF_NUMERIC = 110 : T_LONG = 111 : T_WORD = 112 : SAF_BIT = 113 : SAF_INTEGER = 114
        sdtByte = 115 : sdtInteger = 116 : AutoIncrement = 117 : [Integer] = 118
        SAFDataTypeID = 119 : SAFDataTypeShort = 120 : SAFDataTypeEnumSAFInteger = 121
        SAFDataTypeEnumSAFNumeric = 122 : SAFBYTE = 123 : sysSAFTypeFlag = 124
        sysSAFTypeNumerical = 125 : saGuid = 126 : saShortSInt = 127 : sdInteger = 128
        sdLong = 129
        ' Amounts.
        SAFCurrency = 201 : typeNumeric = 202 : saDTFloat = 203 : SADTCurrency = 204
        ' Strings.
        SAFString = 301 : typeString = 302 : saDTString = 303 : SADTVarChar = 304
        SAF_TEXT = 305 : T_TEXT = 306 : SAF_STRING = 307 : sdtAsciiString = 308 : Text = 309
        SAFDataTypeString = 310 : SAFDataTypeEnumSAFCString = 311 : sysSAFTypeString = 312
        saString = 313 : sdString = 314
        ' Long text.
        typeMemo = 401 : sysSAFTypeText = 402 : SAFDataTypeVariant = 403
        ' Booleans.
        SAFBoolean = 501 : saDTBoolean = 502 : SAF_BOOLEAN = 503 : sdtBoolean = 504
        [Boolean] = 505 : sysSAFTypeBoolean = 506
        ' Dates and times.
        SAFDatetime = 601 : SAF_DATETIME = 602 : SAFDataTypeDateTime = 603
        SAFDataTypeEnumSAFTimeStamp = 604 : sysSAFTypeDate_Time = 605
        ' Linked objects, not stored.
        SAFObject = 701 : typeObject = 702 : saDTObject = 703 : SADTLinkObject = 704
        SAF_REL = 705 : PROPERTY_ = 706 : SAF_LINKEDOBJECT = 707 : sdtObject = 708
        [Object] = 709 : SAFDataTypeObject = 710 : SAFDataTypeEnumSAFObject = 711 : SAFLINK = 712
        sysSAFTypeObject = 713 : saObject = 714 : sdObject = 715
    End Enum

    Public Enum IndexTypeEnum
        ' An index on one or more other fields.
        SAFIndexSecondary = 1 : indexSecondary = 1 : saIndexSecondary = 1 : IndexCSIdx = 1
        NORMAL_INDEX = 1 : Manual = 1 : SAFSIMPLEIDX = 1 : sitNavigation = 1 : indRepeated = 1
        IndexTypeSecondary = 1 : NonUnique = 1 : sysSAFIndexForeign = 1 : saIndex = 1
        indexDuplicate = 1
        ' The primary key.
        PrimaryIndex = 2 : SAFIndexPrimary = 2 : indexPrimary = 2 : saIndexPrimary = 2
        IndexClustered = 2 : SAF_ORDERED_INDEX = 2 : UNIQUE_INDEX = 2 : Clustered = 2
        SAFSEQIDX = 2 : sitPrimary = 2 : indNonRepeated = 2 : IndexTypePrimary = 2
        sysSAFIndexPrimary = 2 : saClusteredIndex = 2 : indexUnique = 2
        ' A unique index.
        SAF_UNIQUE_INDEX = 3 : Unique = 3 : IndexTypeUnique = 3 : IndexTypeEnumUnique = 3
        sysSAFIndexUnique = 3
    End Enum

    <Flags>
    Public Enum LinkAttributeEnum As Long
        LADependent = 1L << 0 : LAKeepLocal = 1L << 1 : LARelated = 1L << 2
        SAFDeleteNull = 1L << 3 : linkClustered = 1L << 4 : linkClusteredResultSet = 1L << 5
        linkMembers = 1L << 6 : linkNoPersistent = 1L << 7 : saLinkOneToOne = 1L << 8
        cLinkAllowUpdateMask = 1L << 9 : LinkManual = 1L << 10 : LinkVector = 1L << 11
        SAF_RELLINK_CARDINAL = 1L << 12 : SAF_RELLINK_CONST_RELATOR = 1L << 13
        SAF_RELLINK_FIXED_RELATOR = 1L << 14 : SAF_RELLINK_RELATED = 1L << 15
        CURRENCY_COMPANY_LINK = 1L << 16 : SAF_LA_AUTOREQUERY = 1L << 17
        SAF_LA_DELETE = 1L << 18 : SAF_LA_REQUERY = 1L << 19 : SAF_LA_SAVE = 1L << 20
        SAFLINKPARENT = 1L << 21 : sltAll = 1L << 22 : sltQueryable = 1L << 23
        RefDst = 1L << 24 : UserDefinedQry = 1L << 25 : SAFAttr_LINKTOOBJECT = 1L << 26
        LinkAttributeEnumLinkDependent = 1L << 27 : LinkAttributeEnumLinkDirect = 1L << 28
        AUTOMATIC_QUERY = 1L << 29 : sysSAFLinkAutoQuery = 1L << 30
        sysSAFLinkAutoUpdate = 1L << 31 : sysSAFLinkFromForeign = 1L << 32
        sysSAFLinkFromOID = 1L << 33 : sysSAFLinkFromPrimary = 1L << 34
        ISAFLinkObject = 1L << 35 : linkReadOnly = 1L << 36
    End Enum

    Public Enum SAFFindDirectionEnum
        SAFFindNext = 0 : findForward = 0 : saFindFirst = 0 : FIND_NEXT = 0 : SF_FIRST = 0
        sfdFromStart = 0 : FindDirectionFirst = 0 : SAFDirectionFirst = 0
        SAFFindDirectionEnumAny = 0 : SAFDefaultDir = 0 : sysSAFFindForward = 0 : saFindDown = 0
        findFirst = 0
    End Enum

    Public Enum SAFLanguageEnum
        WRRCode = 0 : SAF_LANG_OBJECT = 0 : SL_ACTIVE = 0 : SAFLanguageEnumDefault = 0
        sysSAFBaseLanguage = 0
        CMCode = 1 : SAF_LANG_PRESENTATION = 1 : SL_CONNECT = 1 : mastercode = 1
        sysSAFCurrentLanguage = 1
    End Enum

    Public Enum SQLExecuteEnum
        NoReturn = 0 : OpenForwardOnly = 1 : OpenKeyset = 2
    End Enum

    Public Enum SAFSysFlagsEnum
        SAF_SYSFLAG_ARCHIVE = &H100
    End Enum

    Public Enum SystemFlagsEnum
        SAFFlags_OBJECTDIRECTMODIFIED = &H100
    End Enum

    Public Enum SAFUserOptionsEnum
        SAF_UO_GLOBAL = 0
    End Enum

    Public Enum SAFGetOptionLevel
        SAFOptionLevel_Global = 0
    End Enum

End Namespace
