' Wraps a generic inner ISAFObject as a COM-visible object for FRTAXONOMYTYPE rows. It defines
' that object's columns, links and index layout, and forwards almost every interface call to it.
' The inner object is created the first time SAFConnect is assigned, so that assignment must come
' before Init or any other member, all of which dereference mData. Init then sets a default sort
' and places the cursor on the first row. Execute, the Field setter, Attributes and IsValid add
' local handling on top: routing MoveRow, writing through dotted field paths, answering fixed
' schema attributes and keeping the last validation error.
Option Compare Text
Imports Mellaria.SAF.ServFunctions
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.SAFTypeLibNET

<System.Runtime.InteropServices.ComVisible(True)> <System.Runtime.InteropServices.ProgIdAttribute("FRTaxonomyType_NET.FRTaxonomyType")> <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> <System.Runtime.InteropServices.ComDefaultInterface(GetType(ISAFObject))> _
Public Class FRTaxonomyType
    Implements ISAFObject

    ''' <summary>
    ''' Connection handed in through the SAFConnect property; Execute and the index-info attribute
    ''' use its Parent to build new parameter objects.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Inner object that does the actual data work; stays Nothing until SAFConnect is first
    ''' assigned.
    ''' </summary>
    Private mData As ISAFObject
    Private mParent As ISAFObject
    ''' <summary>
    ''' Filled only by IsValid when validation fails, and returned by Attributes for
    ''' sdObjectLastError.
    ''' </summary>
    Private mErrorDescription As String = ""
    ''' <summary>
    ''' An empty Order falls back to "SortNo, ID" before the inner Init runs, so rows come back in
    ''' SORTNO order with ID breaking ties. Init's result is returned even though LastRec and
    ''' FirstRec run afterwards, and that pair leaves the cursor on the first row.
    ''' </summary>
    Private Function ISAFObject_Init() As Boolean Implements ISAFObject.Init

        If mData.Order = "" Then
            mData.Order = "SortNo, ID"
        End If
        ISAFObject_Init = mData.Init
        mData.LastRec()
        mData.FirstRec()
    End Function
    ''' <summary>
    ''' Delegates to MoveRecord and passes the parameters by reference, so anything MoveRecord
    ''' writes into them reaches the caller of Execute.
    ''' </summary>
    Function MoveRow(ByRef pParams As ISAFParams)
        MoveRow = MoveRecord(pParams)
    End Function
    ''' <summary>
    ''' params is ByRef, so a caller that passes Nothing gets back the parameter object created
    ''' here. pID is only used in that case, and only when it is nonzero: it is stored under the
    ''' path ID/1.
    ''' </summary>
    Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef params As SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            If pID <> 0 Then
                ParamsValue(params, {"ID", "1"}) = pID
            End If
        End If

        ' Option Compare Text makes this match case-insensitive, so "moverow" is also handled
        ' here. Any other name, and MoveRow never, falls through to the inner object's Execute.
        Select Case name
            Case "MoveRow"
                Return MoveRow(params)
        End Select
        ISAFObject_Execute = mData.Execute(name, params)
    End Function
    ''' <summary>
    ''' Clearing first means a repeated call leaves exactly this column set rather than adding
    ''' duplicates. ID is the hidden unique primary key. IDFRTAXONOMY and IDELEMENT are hidden,
    ''' editable integer columns with duplicate-allowed indexes, and each feeds one of the two
    ''' read-only object links defined at the end.
    ''' </summary>
    Private Sub InitFields()
        Dim lField As ISAFField
        Dim lFields As ISAFFields
        lFields = mData.Fields
        lFields.Clear()

        lField = lFields.newField()
        With lField
            .Name = "ID"
            .FType = SAFDataType.sdInteger
            .Attributes(ISAFFieldAttributeEnum.sdFieldIsPrimaryKey) = True
            .Attributes(ISAFFieldAttributeEnum.sdFieldIsHidden) = True
            .IndexType = IndexTypeEnum.indexUnique
        End With
        lFields.Add(lField)

        lField = lFields.newField()
        With lField
            .Name = "SYS_FLAGS"
            .FType = SAFDataType.sdLong
            .Attributes(ISAFFieldAttributeEnum.sdFieldIsHidden) = True
        End With
        lFields.Add(lField)


        lField = lFields.newField()
        With lField
            .Name = "TAGNAME"
            .FType = SAFDataType.sdString
            .Size = 255
            .Attributes(ISAFFieldAttributeEnum.sdFieldIsRequired) = True
        End With
        lFields.Add(lField)
        lField = lFields.newField()
        With lField
            .Name = "SORTNO"
            .FType = SAFDataType.sdInteger
            .Attributes(ISAFFieldAttributeEnum.sdFieldIsRequired) = True
        End With
        lFields.Add(lField)
        lField = lFields.newField()
        With lField
            .Name = "SAFINDEX"
            .FType = SAFDataType.sdString
            .Size = 127
            ' SAFINDEX and NAME are the only columns flagged with sdFieldIndexContains.
            .Attributes(ISAFFieldAttributeEnum.sdFieldIndexContains) = True
            .Attributes(ISAFFieldAttributeEnum.sdFieldIsRequired) = True
        End With
        lFields.Add(lField)
        lField = lFields.newField()
        With lField
            .Name = "PREVSORTNO" 'régi sorszám
            .FType = SAFDataType.sdInteger
            .Attributes(ISAFFieldAttributeEnum.sdFieldIsRequired) = True
        End With
        lFields.Add(lField)
        lField = lFields.newField()
        With lField
            .Name = "NAME"
            .FType = SAFDataType.sdString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.sdFieldIndexContains) = True
            .Attributes(ISAFFieldAttributeEnum.sdFieldIsRequired) = True
        End With
        lFields.Add(lField)
        lField = lFields.newField()
        With lField
            .Name = "MINOCCURS"
            .FType = SAFDataType.sdInteger
            .Attributes(ISAFFieldAttributeEnum.sdFieldIsRequired) = True
        End With
        lFields.Add(lField)
        lField = lFields.newField()
        With lField
            .Name = "MAXOCCURS"
            .FType = SAFDataType.sdInteger
            .Attributes(ISAFFieldAttributeEnum.sdFieldIsRequired) = True
        End With
        lFields.Add(lField)
        lField = lFields.newField()
        With lField
            .Name = "IDFRTAXONOMY"
            .FType = SAFDataType.sdInteger
            .Attributes(ISAFFieldAttributeEnum.sdFieldIsHidden) = True
            .Attributes(ISAFFieldAttributeEnum.sdFieldIsEditable) = True
            .IndexType = IndexTypeEnum.indexDuplicate
        End With
        lFields.Add(lField)
        lField = lFields.newField()
        With lField
            .Name = "IDELEMENT"
            .FType = SAFDataType.sdInteger
            .Attributes(ISAFFieldAttributeEnum.sdFieldIsHidden) = True
            .Attributes(ISAFFieldAttributeEnum.sdFieldIsEditable) = True
            .IndexType = IndexTypeEnum.indexDuplicate
        End With
        lFields.Add(lField)


        ' Both object fields, FRTAXONOMY and ELEMENT, link to the FRTAXONOMY object and differ
        ' only in which integer column their link property names. This one pairs the linked
        ' object's ID with this row's IDFRTAXONOMY value through the "ID=<?>" query.
        lField = lFields.newField()
        With lField
            .Name = "FRTAXONOMY"
            .FType = SAFDataType.sdObject
            .LinkObject = "FRTAXONOMY"
            .LinkAttributes = LinkAttributeEnum.linkReadOnly
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMY"
            End With
        End With
        lFields.Add(lField)

        lField = lFields.newField()
        With lField
            .Name = "ELEMENT"
            .FType = SAFDataType.sdObject
            .LinkObject = "FRTAXONOMY"
            .LinkAttributes = LinkAttributeEnum.linkReadOnly
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDELEMENT"
            End With
        End With
        lFields.Add(lField)


        ' The query is set after the fields are defined, and it selects every column of
        ' FRTAXONOMYTYPE.
        mData.Query = "SELECT * FROM FRTAXONOMYTYPE"
    End Sub

    ReadOnly Property ISAFObject_SAFType() As String Implements ISAFObject.SAFType
        Get
            ISAFObject_SAFType = "FRTaxonomyType"
        End Get
    End Property

    Private Function ISAFObject_AddNew() As Boolean Implements ISAFObject.AddNew
        ISAFObject_AddNew = mData.AddNew()
    End Function
    Private Function ISAFObject_Update() As Boolean Implements ISAFObject.Update
        ISAFObject_Update = mData.Update()
    End Function
    Private Function ISAFObject_CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        ISAFObject_CancelUpdate = mData.CancelUpdate()
    End Function
    Private Function ISAFObject_Delete() As Boolean Implements ISAFObject.Delete
        ISAFObject_Delete = mData.Delete()
    End Function
    ''' <summary>
    ''' off and start pass through unchanged; start stays Nothing when the caller omits it.
    ''' </summary>
    Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
        ISAFObject_Move = mData.Move(off, start)
    End Function
    Private Function ISAFObject_FirstRec() As Boolean Implements ISAFObject.FirstRec
        ISAFObject_FirstRec = mData.FirstRec()
    End Function
    Private Function ISAFObject_LastRec() As Boolean Implements ISAFObject.LastRec
        ISAFObject_LastRec = mData.LastRec()
    End Function
    Private Function ISAFObject_PrevRec() As Boolean Implements ISAFObject.PrevRec
        ISAFObject_PrevRec = mData.PrevRec()
    End Function
    Private Function ISAFObject_NextRec() As Boolean Implements ISAFObject.NextRec
        ISAFObject_NextRec = mData.NextRec()
    End Function
    ReadOnly Property ISAFObject_Count() As Integer Implements ISAFObject.Count
        Get
            ISAFObject_Count = mData.Count
        End Get
    End Property
    Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        ISAFObject_Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function
    Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.findFirst) As Boolean Implements ISAFObject.Find
        ISAFObject_Find = mData.Find(vFind, direction)
    End Function
    Private Function ISAFObject_ChangeStructure(ByVal newFields As SAFTypeLibNET.ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        ISAFObject_ChangeStructure = mData.ChangeStructure(newFields)
    End Function
    ReadOnly Property ISAFObject_LinkProperty() As SAFTypeLibNET.ISAFProperty Implements ISAFObject.LinkProperty
        Get
            ISAFObject_LinkProperty = mData.LinkProperty
        End Get
    End Property
    ''' <summary>
    ''' rows = -1 is passed through as given when no row count is supplied.
    ''' </summary>
    Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        ISAFObject_GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
    End Function
    ReadOnly Property ISAFObject_Fields() As SAFTypeLibNET.ISAFFields Implements ISAFObject.Fields
        Get
            ISAFObject_Fields = mData.Fields
        End Get
    End Property
    ''' <summary>
    ''' The getter forwards pIndex as is. The setter splits the write by value kind: non-string
    ''' reference objects use the property assignment, while strings and value types go through
    ''' let_Field, or through a sub-object when the name contains a dot.
    ''' </summary>
    Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            ISAFObject_Field = mData.Field(pIndex)
        End Get
        Set(ByVal Value As Object)
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Field(pIndex) = Value
            Else
                Dim pPoint As Integer
                ' The dot search uses CompareMethod.Binary, and only the first dot counts.
                ' Everything after it, including further dots, is passed on to the sub-object as
                ' its own field name.
                If InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                    ' The inner object is switched to sdObjectCurrentRowVariant before the
                    ' sub-object field is read, so the write targets the sub-object of the current
                    ' row.
                    mData.let_Attributes(ISAFObjectAttributeEnum.sdObjectCurrentRowVariant, True)
                    pPoint = InStr(1, pIndex, ".", CompareMethod.Binary)
                    ' For example, "FRTAXONOMY.NAME" gives pPoint = 11, Left(...,10) =
                    ' "FRTAXONOMY" and Mid(...,12) = "NAME". The FRTAXONOMY field value is cast to
                    ' ISAFObject, and its NAME field receives Value.
                    CType(mData.Field(Left(pIndex, pPoint - 1)), ISAFObject).Field(Mid(pIndex, pPoint + 1)) = Value
                Else
                    mData.let_Field(pIndex, Value)
                End If
            End If
        End Set
    End Property
    Property ISAFObject_Order() As String Implements ISAFObject.Order
        Get
            ISAFObject_Order = mData.Order
        End Get
        Set(ByVal Value As String)
            mData.Order = Value
        End Set
    End Property
    Property ISAFObject_Filter() As String Implements ISAFObject.Filter
        Get
            ISAFObject_Filter = mData.Filter
        End Get
        Set(ByVal Value As String)
            mData.Filter = Value
        End Set
    End Property
    Property ISAFObject_Query() As String Implements ISAFObject.Query
        Get
            ISAFObject_Query = mData.Query
        End Get
        Set(ByVal Value As String)
            mData.Query = Value
        End Set
    End Property
    ReadOnly Property ISAFObject_BOF() As Boolean Implements ISAFObject.BOF
        Get
            ISAFObject_BOF = mData.BOF
        End Get
    End Property
    ReadOnly Property ISAFObject_EOF() As Boolean Implements ISAFObject.EOF
        Get
            ISAFObject_EOF = mData.EOF
        End Get
    End Property
    ''' <summary>
    ''' When the inner object is invalid, its last-error attribute is copied into mErrorDescription
    ''' before False is returned, so a later Attributes(sdObjectLastError) call reports it. Once the
    ''' inner object reports valid, the getter returns True whether or not the cursor is at EOF.
    ''' </summary>
    ReadOnly Property ISAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            Dim lValid As Boolean = mData.IsValid
            If Not lValid Then
                mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.sdObjectLastError)
                Return False
            End If
            If mData.EOF Then
                Return True
            End If
            ISAFObject_IsValid = lValid
        End Get
    End Property
    Property ISAFObject_Bookmark() As Object Implements ISAFObject.Bookmark
        Get
            ISAFObject_Bookmark = mData.Bookmark
        End Get
        Set(ByVal Value As Object)
            mData.Bookmark = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter answers five attribute kinds locally and forwards every other index to the inner
    ''' object. The setter mirrors the Field setter's rule: non-string reference values use the
    ''' property assignment, everything else uses let_Attributes.
    ''' </summary>
    Property ISAFObject_Attributes(ByVal index As ISAFObjectAttributeEnum) _
    As Object Implements ISAFObject.Attributes
        Get
            Select Case index
                ' Returns a new parameter set describing the indexes InitFields declares. ID is
                ' both clustered and primary key, and each named secondary index lists a single
                ' field under Field_1.
                Case ISAFObjectAttributeEnum.sdObjectIndexInfo
                    Dim retVal As ISAFParams
                    retVal = mSAFConnect.Parent.newISAFParams
                    ParamsValue(retVal, {"Clustered"}) = "ID"
                    ParamsValue(retVal, {"Primary"}) = "ID"
                    ParamsValue(retVal, {"I_FRTaxonomyType_IDFRTAXONOMY", "Field_1"}) = "IDFRTAXONOMY"
                    ParamsValue(retVal, {"I_FRTaxonomyType_IDELEMENT", "Field_1"}) = "IDELEMENT"
                    Return retVal

                ' ReDim(22, 2) yields 23 rows of 3 columns: a row name, an ID column name and a
                ' Boolean. Rows 0 to 10 are FQDescCustomRow with IDFRTAXONOMYTYPE1 through 11 and
                ' True. Rows 11 to 21 are FPReportCustomRow with the same eleven names and False.
                ' Row 22 adds FPReportCustomRow with the unnumbered IDFRTAXONOMYTYPE.
                Case ISAFObjectAttributeEnum.sdObjectCustomRows
                    Dim retVal(,) As Object
                    ReDim retVal(22, 2)
                    retVal(0, 0) = "FQDescCustomRow" : retVal(0, 1) = "IDFRTAXONOMYTYPE1" : retVal(0, 2) = True
                    retVal(1, 0) = "FQDescCustomRow" : retVal(1, 1) = "IDFRTAXONOMYTYPE2" : retVal(1, 2) = True
                    retVal(2, 0) = "FQDescCustomRow" : retVal(2, 1) = "IDFRTAXONOMYTYPE3" : retVal(2, 2) = True
                    retVal(3, 0) = "FQDescCustomRow" : retVal(3, 1) = "IDFRTAXONOMYTYPE4" : retVal(3, 2) = True
                    retVal(4, 0) = "FQDescCustomRow" : retVal(4, 1) = "IDFRTAXONOMYTYPE5" : retVal(4, 2) = True
                    retVal(5, 0) = "FQDescCustomRow" : retVal(5, 1) = "IDFRTAXONOMYTYPE6" : retVal(5, 2) = True
                    retVal(6, 0) = "FQDescCustomRow" : retVal(6, 1) = "IDFRTAXONOMYTYPE7" : retVal(6, 2) = True
                    retVal(7, 0) = "FQDescCustomRow" : retVal(7, 1) = "IDFRTAXONOMYTYPE8" : retVal(7, 2) = True
                    retVal(8, 0) = "FQDescCustomRow" : retVal(8, 1) = "IDFRTAXONOMYTYPE9" : retVal(8, 2) = True
                    retVal(9, 0) = "FQDescCustomRow" : retVal(9, 1) = "IDFRTAXONOMYTYPE10" : retVal(9, 2) = True
                    retVal(10, 0) = "FQDescCustomRow" : retVal(10, 1) = "IDFRTAXONOMYTYPE11" : retVal(10, 2) = True
                    retVal(11, 0) = "FPReportCustomRow" : retVal(11, 1) = "IDFRTAXONOMYTYPE1" : retVal(11, 2) = False
                    retVal(12, 0) = "FPReportCustomRow" : retVal(12, 1) = "IDFRTAXONOMYTYPE2" : retVal(12, 2) = False
                    retVal(13, 0) = "FPReportCustomRow" : retVal(13, 1) = "IDFRTAXONOMYTYPE3" : retVal(13, 2) = False
                    retVal(14, 0) = "FPReportCustomRow" : retVal(14, 1) = "IDFRTAXONOMYTYPE4" : retVal(14, 2) = False
                    retVal(15, 0) = "FPReportCustomRow" : retVal(15, 1) = "IDFRTAXONOMYTYPE5" : retVal(15, 2) = False
                    retVal(16, 0) = "FPReportCustomRow" : retVal(16, 1) = "IDFRTAXONOMYTYPE6" : retVal(16, 2) = False
                    retVal(17, 0) = "FPReportCustomRow" : retVal(17, 1) = "IDFRTAXONOMYTYPE7" : retVal(17, 2) = False
                    retVal(18, 0) = "FPReportCustomRow" : retVal(18, 1) = "IDFRTAXONOMYTYPE8" : retVal(18, 2) = False
                    retVal(19, 0) = "FPReportCustomRow" : retVal(19, 1) = "IDFRTAXONOMYTYPE9" : retVal(19, 2) = False
                    retVal(20, 0) = "FPReportCustomRow" : retVal(20, 1) = "IDFRTAXONOMYTYPE10" : retVal(20, 2) = False
                    retVal(21, 0) = "FPReportCustomRow" : retVal(21, 1) = "IDFRTAXONOMYTYPE11" : retVal(21, 2) = False
                    retVal(22, 0) = "FPReportCustomRow" : retVal(22, 1) = "IDFRTAXONOMYTYPE" : retVal(22, 2) = False
                    Return retVal

                ' LastError, IsTransaction and HasStructure are answered here and never reach the
                ' inner object. IsTransaction and HasStructure are always False for this type.
                Case ISAFObjectAttributeEnum.sdObjectLastError
                    Return mErrorDescription
                Case ISAFObjectAttributeEnum.sdObjectIsTransaction
                    Return False
                Case ISAFObjectAttributeEnum.sdObjectHasStructure
                    Return False
                ' Case Else is empty, so unmatched indexes leave the Select and reach the
                ' forwarding Return below.
                Case Else
            End Select

            Return mData.Attributes(index)
        End Get
        Set(ByVal Value As Object)
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Attributes(index) = Value
            Else
                mData.let_Attributes(index, Value)
            End If
        End Set
    End Property
    Property ISAFObject_Tag() As Object Implements ISAFObject.Tag
        Get
            ISAFObject_Tag = mData.Tag
        End Get
        Set(ByVal Value As Object)
            mData.Tag = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns exactly what was last assigned.
    ''' </summary>
    Property ISAFObject_SAFConnect() As SAFTypeLibNET.ISAFConnect Implements ISAFObject.SAFConnect
        Get
            ISAFObject_SAFConnect = mSAFConnect
        End Get
        Set(ByVal Value As SAFTypeLibNET.ISAFConnect)
            mSAFConnect = Value
            ' The inner object is created, parented to this wrapper, connected and given its
            ' fields only on the first assignment. Later assignments replace mSAFConnect but leave
            ' mData bound to the connection it was created with.
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only stored and returned here; the inner object's Parent is set to this wrapper separately,
    ''' in the SAFConnect setter.
    ''' </summary>
    Property ISAFObject_Parent() As SAFTypeLibNET.ISAFObject Implements ISAFObject.Parent
        Get
            ISAFObject_Parent = mParent
        End Get
        Set(ByVal Value As SAFTypeLibNET.ISAFObject)
            mParent = Value
        End Set
    End Property
End Class
