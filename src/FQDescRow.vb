' Defines one row type as a COM-visible object that hands almost all work to an inner ISAFObject
' obtained from the connection. Setting SAFConnect must come first, because mData stays Nothing
' until that setter creates it, marks this wrapper as its parent and builds the field list and
' base query in InitFields. Navigation, editing, querying, ordering and filtering pass straight
' through to mData. The wrapper itself acts only in Execute (default params), in the Field setter
' (dotted paths into linked objects), in IsValid (capturing error text) and in Attributes (index
' layout, sub-items, error text and two fixed flags). Option Compare Text makes plain string
' comparisons here case-insensitive, though the dot searches pass CompareMethod.Binary explicitly.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFTypeLibNET.SAFDataType
Imports Mellaria.SAF.SAFTypeLibNET.ISAFFieldAttributeEnum
Imports Mellaria.SAF.SAFTypeLibNET.IndexTypeEnum
Imports Mellaria.SAF.SAFTypeLibNET.LinkAttributeEnum
Imports Mellaria.SAF.SAFTypeLibNET.ISAFObjectAttributeEnum
Imports Mellaria.SAF.ServFunctions.SAFServFunctions

''' <summary>
''' With ClassInterfaceType.None no class interface is generated, so COM clients that create the
''' object through its ProgId reach it only through ISAFObject, which is also its default interface;
''' that is why every member below is Private and bound by Implements.
''' </summary>
<ClassInterface(ClassInterfaceType.None), ProgId("FQDescRow_NET.FQDescRow"), ComDefaultInterface(GetType(ISAFObject)), ComVisible(True)> Public Class FQDescRow
    Implements ISAFObject

    ''' <summary>
    ''' Assigned only in the SAFConnect setter, and used by Execute and the clustered-fields
    ''' attribute to create new ISAFParams; both fail with a null reference if called before the
    ''' connection is set.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' The inner object that stores rows and fields; it is created once, on the first SAFConnect
    ''' assignment, and every delegating member dereferences it without a null check.
    ''' </summary>
    Private mData As ISAFObject
    ''' <summary>
    ''' Held only for the Parent property; it is not passed to mData, whose own Parent is this
    ''' wrapper.
    ''' </summary>
    Private mParent As ISAFObject
    ''' <summary>
    ''' Filled by IsValid when the inner check fails and returned by
    ''' Attributes(saObjAttErrorDescription); it keeps the text of the last failed check until
    ''' another failure overwrites it.
    ''' </summary>
    Private mErrorDescription As String = ""

    ''' <summary>
    ''' If the caller passes no params, a fresh set is created and, ByRef, handed back to the
    ''' caller; a nonzero pID is stored under the path ID/1, and the inner call always gets 0 for
    ''' pID. Example: Execute("X", , 42) builds params holding 42 at ID/1 and calls
    ''' mData.Execute("X", params, 0). When params is supplied, pID is ignored.
    ''' </summary>
    Private Function ISAFObject_Execute(name As String, Optional ByRef params As ISAFParams = Nothing, Optional pID As Integer = 0) As Object Implements ISAFObject.Execute
        ''MELLARIA Standard Execute code - Do not modify----
        If params Is Nothing Then
            ' Needs mSAFConnect and its Parent to be set, which holds only after the SAFConnect
            ' setter has run.
            params = mSAFConnect.Parent.newISAFParams
            If pID <> 0 Then ParamsValue(params, {"ID", "1"}) = pID
        End If

        ''MELLARIA Standard Execute code END - Do not modify----
        Return mData.Execute(name, params, 0)
    End Function

    ''' <summary>
    ''' Called only from the SAFConnect setter, once mData exists; it rebuilds the inner field list
    ''' from scratch and sets the base query after the last field is added.
    ''' </summary>
    Private Sub InitFields()
        'MELLARIA SAF Fields Collection - Do not modify----
        Dim fld As ISAFField
        Dim coll As ISAFFields

        coll = mData.Fields
        ' Clearing first means a repeat call cannot leave duplicate field definitions behind.
        coll.Clear

        ' ID is system-owned, read-only and carries the clustered index; the clustered-fields
        ' attribute below names the same column as both Clustered and Primary, so the two places
        ' must agree.
        fld = coll.newField
        With fld
            .Name = "ID"
            .FType = SADTInteger
            .Attributes(saAttSystem) = True
            .Attributes(saAttCanNotModify) = True
            .IndexType = IndexClustered
        End With
        coll.Add(fld)

        ' Read-only small integer, with no index and no null allowance.
        fld = coll.newField
        With fld
            .Name = "SYS_FLAGS"
            .FType = SADTSmallInt
            .Attributes(saAttCanNotModify) = True
        End With
        coll.Add(fld)

        ' SORTNO may be null and has no index.
        fld = coll.newField
        With fld
            .Name = "SORTNO"
            .FType = SADTInteger
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        ' Text of up to 127 characters with a non-unique index; it may be null.
        fld = coll.newField
        With fld
            .Name = "SAFINDEX"
            .FType = SADTVarChar
            .Size = 127
            .Attributes(saAttIndexNotUnique) = True
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        ' The name/ratio pairs are declared from column 9 down to column 1 and then 11 and 10, not
        ' in numeric order; each ratio is a nullable currency and each name a nullable
        ' 127-character indexed text.
        fld = coll.newField
        With fld
            .Name = "COL9RATIO"
            .FType = SADTCurrency
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL9NAME"
            .FType = SADTVarChar
            .Size = 127
            .Attributes(saAttIndexNotUnique) = True
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL8RATIO"
            .FType = SADTCurrency
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL8NAME"
            .FType = SADTVarChar
            .Size = 127
            .Attributes(saAttIndexNotUnique) = True
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL7RATIO"
            .FType = SADTCurrency
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL7NAME"
            .FType = SADTVarChar
            .Size = 127
            .Attributes(saAttIndexNotUnique) = True
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL6RATIO"
            .FType = SADTCurrency
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL6NAME"
            .FType = SADTVarChar
            .Size = 127
            .Attributes(saAttIndexNotUnique) = True
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL5RATIO"
            .FType = SADTCurrency
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL5NAME"
            .FType = SADTVarChar
            .Size = 127
            .Attributes(saAttIndexNotUnique) = True
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL4RATIO"
            .FType = SADTCurrency
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL4NAME"
            .FType = SADTVarChar
            .Size = 127
            .Attributes(saAttIndexNotUnique) = True
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL3RATIO"
            .FType = SADTCurrency
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL3NAME"
            .FType = SADTVarChar
            .Size = 127
            .Attributes(saAttIndexNotUnique) = True
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL2RATIO"
            .FType = SADTCurrency
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL2NAME"
            .FType = SADTVarChar
            .Size = 127
            .Attributes(saAttIndexNotUnique) = True
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL1RATIO"
            .FType = SADTCurrency
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL1NAME"
            .FType = SADTVarChar
            .Size = 127
            .Attributes(saAttIndexNotUnique) = True
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        ' Columns 11 and 10 follow column 1, so the field collection order differs from the column
        ' numbers.
        fld = coll.newField
        With fld
            .Name = "COL11RATIO"
            .FType = SADTCurrency
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL11NAME"
            .FType = SADTVarChar
            .Size = 127
            .Attributes(saAttIndexNotUnique) = True
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL10RATIO"
            .FType = SADTCurrency
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL10NAME"
            .FType = SADTVarChar
            .Size = 127
            .Attributes(saAttIndexNotUnique) = True
            .Attributes(saAttCanBeNull) = True
        End With
        coll.Add(fld)

        ' The foreign-key integers from here to IDFRTAXONOMY are all mandatory, read-only and
        ' marked IndexCSIdx; each has a matching named index entry in the clustered-fields block
        ' of Attributes.
        fld = coll.newField
        With fld
            .Name = "IDFRDESCRIPTION"
            .FType = SADTInteger
            .Attributes(saAttCanNotModify) = True
            .Attributes(saAttMandatory) = True
            .IndexType = IndexCSIdx
        End With
        coll.Add(fld)

        ' IDCOL1FORMULA through IDCOL11FORMULA each hold the ID that the matching COLnFORMULA link
        ' field below uses to reach its target row.
        fld = coll.newField
        With fld
            .Name = "IDCOL1FORMULA"
            .FType = SADTInteger
            .Attributes(saAttCanNotModify) = True
            .Attributes(saAttMandatory) = True
            .IndexType = IndexCSIdx
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "IDCOL2FORMULA"
            .FType = SADTInteger
            .Attributes(saAttCanNotModify) = True
            .Attributes(saAttMandatory) = True
            .IndexType = IndexCSIdx
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "IDCOL3FORMULA"
            .FType = SADTInteger
            .Attributes(saAttCanNotModify) = True
            .Attributes(saAttMandatory) = True
            .IndexType = IndexCSIdx
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "IDCOL4FORMULA"
            .FType = SADTInteger
            .Attributes(saAttCanNotModify) = True
            .Attributes(saAttMandatory) = True
            .IndexType = IndexCSIdx
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "IDCOL5FORMULA"
            .FType = SADTInteger
            .Attributes(saAttCanNotModify) = True
            .Attributes(saAttMandatory) = True
            .IndexType = IndexCSIdx
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "IDCOL6FORMULA"
            .FType = SADTInteger
            .Attributes(saAttCanNotModify) = True
            .Attributes(saAttMandatory) = True
            .IndexType = IndexCSIdx
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "IDCOL7FORMULA"
            .FType = SADTInteger
            .Attributes(saAttCanNotModify) = True
            .Attributes(saAttMandatory) = True
            .IndexType = IndexCSIdx
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "IDCOL8FORMULA"
            .FType = SADTInteger
            .Attributes(saAttCanNotModify) = True
            .Attributes(saAttMandatory) = True
            .IndexType = IndexCSIdx
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "IDCOL9FORMULA"
            .FType = SADTInteger
            .Attributes(saAttCanNotModify) = True
            .Attributes(saAttMandatory) = True
            .IndexType = IndexCSIdx
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "IDCOL10FORMULA"
            .FType = SADTInteger
            .Attributes(saAttCanNotModify) = True
            .Attributes(saAttMandatory) = True
            .IndexType = IndexCSIdx
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "IDCOL11FORMULA"
            .FType = SADTInteger
            .Attributes(saAttCanNotModify) = True
            .Attributes(saAttMandatory) = True
            .IndexType = IndexCSIdx
        End With
        coll.Add(fld)

        ' Backs the FRTAXONOMY link field declared last.
        fld = coll.newField
        With fld
            .Name = "IDFRTAXONOMY"
            .FType = SADTInteger
            .Attributes(saAttCanNotModify) = True
            .Attributes(saAttMandatory) = True
            .IndexType = IndexCSIdx
        End With
        coll.Add(fld)

        ' A manual link: the query ID=<?> is filled from this row's IDFRDESCRIPTION, so the linked
        ' FRDESCRIPTION object shows the row whose ID equals that value.
        fld = coll.newField
        With fld
            .Name = "FRDESCRIPTION"
            .FType = SADTLinkObject
            .LinkObject = "FRDESCRIPTION"
            .LinkAttributes = LinkManual
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRDESCRIPTION"
            End With
        End With
        coll.Add(fld)

        ' The key runs the other way here: child FQDESCCUSTOMROW rows whose IDFQDESCROW equals
        ' this row's ID. LinkVector is combined with the update mask, and the saObjAttSubItems
        ' answer in Attributes names the same child type and key.
        fld = coll.newField
        With fld
            .Name = "FQDESCCUSTOMROW"
            .FType = SADTLinkObject
            .LinkObject = "FQDESCCUSTOMROW"
            .LinkAttributes = cLinkAllowUpdateMask + LinkVector
            .LinkQuery = "IDFQDESCROW=<?>"
            With .LinkProperty
                .Name = "IDFQDESCROW"
                .Value = "ID"
            End With
        End With
        coll.Add(fld)

        ' COL1FORMULA through COL11FORMULA all point at BQSTATEMENTROW with the same manual ID=<?>
        ' pattern, each driven by its own IDCOLnFORMULA value.
        fld = coll.newField
        With fld
            .Name = "COL1FORMULA"
            .FType = SADTLinkObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = LinkManual
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL1FORMULA"
            End With
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL2FORMULA"
            .FType = SADTLinkObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = LinkManual
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL2FORMULA"
            End With
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL3FORMULA"
            .FType = SADTLinkObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = LinkManual
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL3FORMULA"
            End With
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL4FORMULA"
            .FType = SADTLinkObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = LinkManual
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL4FORMULA"
            End With
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL5FORMULA"
            .FType = SADTLinkObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = LinkManual
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL5FORMULA"
            End With
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL6FORMULA"
            .FType = SADTLinkObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = LinkManual
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL6FORMULA"
            End With
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL7FORMULA"
            .FType = SADTLinkObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = LinkManual
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL7FORMULA"
            End With
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL8FORMULA"
            .FType = SADTLinkObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = LinkManual
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL8FORMULA"
            End With
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL9FORMULA"
            .FType = SADTLinkObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = LinkManual
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL9FORMULA"
            End With
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL10FORMULA"
            .FType = SADTLinkObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = LinkManual
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL10FORMULA"
            End With
        End With
        coll.Add(fld)

        fld = coll.newField
        With fld
            .Name = "COL11FORMULA"
            .FType = SADTLinkObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = LinkManual
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL11FORMULA"
            End With
        End With
        coll.Add(fld)

        ' Last link field; FRTAXONOMY resolves through IDFRTAXONOMY just as the description link
        ' does.
        fld = coll.newField
        With fld
            .Name = "FRTAXONOMY"
            .FType = SADTLinkObject
            .LinkObject = "FRTAXONOMY"
            .LinkAttributes = LinkManual
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMY"
            End With
        End With
        coll.Add(fld)

        'MELLARIA SAF End Fields Collection - Do not modify----
        mData.Query = "SELECT * FROM FQDESCROW"
    End Sub

    ''' <summary>
    ''' A constant type name, independent of the data held in mData.
    ''' </summary>
    Private ReadOnly Property ISAFObject_SAFType() As String Implements ISAFObject.SAFType
        Get
            Return "FQDescRow"
        End Get
    End Property

    ''' <summary>
    ''' Init and the record and edit methods down to NextRec return the inner object's result
    ''' unchanged; the wrapper adds no checks of its own.
    ''' </summary>
    Private Function ISAFObject_Init() As Boolean Implements ISAFObject.Init
        Return mData.Init()
    End Function

    Private Function ISAFObject_AddNew() As Boolean Implements ISAFObject.AddNew
        Return mData.AddNew()
    End Function

    Private Function ISAFObject_Update() As Boolean Implements ISAFObject.Update
        Return mData.Update()
    End Function

    Private Function ISAFObject_CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        Return mData.CancelUpdate()
    End Function

    Private Function ISAFObject_Delete() As Boolean Implements ISAFObject.Delete
        Return mData.Delete()
    End Function

    ''' <summary>
    ''' The offset and optional start position go through unchanged, so their meaning is the inner
    ''' object's.
    ''' </summary>
    Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
        Return mData.Move(off, start)
    End Function

    Private Function ISAFObject_FirstRec() As Boolean Implements ISAFObject.FirstRec
        Return mData.FirstRec()
    End Function

    Private Function ISAFObject_LastRec() As Boolean Implements ISAFObject.LastRec
        Return mData.LastRec()
    End Function

    Private Function ISAFObject_PrevRec() As Boolean Implements ISAFObject.PrevRec
        Return mData.PrevRec()
    End Function

    Private Function ISAFObject_NextRec() As Boolean Implements ISAFObject.NextRec
        Return mData.NextRec()
    End Function

    ''' <summary>
    ''' The row count comes from mData as it stands, so it reflects the last query or requery.
    ''' </summary>
    Private ReadOnly Property ISAFObject_Count() As Integer Implements ISAFObject.Count
        Get
            Return mData.Count
        End Get
    End Property

    ''' <summary>
    ''' The defaults (member query on, not deep, not local) apply when a COM caller omits arguments;
    ''' the values are forwarded as given.
    ''' </summary>
    Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        Return mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = 0) As Boolean Implements ISAFObject.Find
        Return mData.Find(vFind, direction)
    End Function

    ''' <summary>
    ''' The new field set goes only to mData; InitFields is not rerun, so the declared fields above
    ''' no longer describe the structure after this call.
    ''' </summary>
    Private Function ISAFObject_ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        Return mData.ChangeStructure(newFields)
    End Function

    ''' <summary>
    ''' The link property is read from mData, not from any field declared in InitFields.
    ''' </summary>
    Private ReadOnly Property ISAFObject_LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
        Get
            Return mData.LinkProperty
        End Get
    End Property

    ''' <summary>
    ''' rows = -1 is passed through as the default; the returned array's shape is whatever mData
    ''' produces.
    ''' </summary>
    Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        Return mData.GetRows(rows, start, fields, includeBookmarks)
    End Function


    Private ReadOnly Property ISAFObject_Fields() As ISAFFields Implements ISAFObject.Fields
        Get
            Return mData.Fields
        End Get
    End Property

    ''' <summary>
    ''' Reads go straight to mData. Writes split three ways: object references, values for a dotted
    ''' path, and plain values.
    ''' </summary>
    Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            Return mData.Field(pIndex)
        End Get
        Set(ByVal value As Object)
            ' IsReference is True for strings as well, so strings are excluded here and take the
            ' value route; only real objects are assigned with property-set semantics.
            If IsReference(value) AndAlso Not TypeOf (value) Is String Then
                mData.Field(pIndex) = value
            Else
                ' A dotted name writes into a linked object. Example: for FRDESCRIPTION.X the dot
                ' is at position 14, Left gives FRDESCRIPTION, Mid from 15 gives X, and X is set
                ' on the linked object. Only the first dot splits the name, so anything after it
                ' goes whole to the linked object.
                If InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                    ' Cascade update is switched on before the linked write and is not switched
                    ' off afterwards.
                    mData.let_Attributes(ISAFObjectAttributeEnum.saObjAttCanCascadeUpdate, True)
                    Dim pos As Integer = InStr(1, pIndex, ".", CompareMethod.Binary)
                    Dim o As ISAFObject
                    ' The prefix must name a field whose value converts to ISAFObject, such as one
                    ' of the link fields; a plain column there makes the conversion fail.
                    o = mData.Field(Left(pIndex, pos - 1))
                    o.Field(Mid(pIndex, pos + 1)) = value
                Else
                    ' let_Field is used for values (numbers, strings, Nothing) so the inner object
                    ' receives a value assignment rather than a reference set.
                    mData.let_Field(pIndex, value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Order, Filter, Query, BOF, EOF, Bookmark and Tag are read and written on mData with no
    ''' change.
    ''' </summary>
    Private Property ISAFObject_Order() As String Implements ISAFObject.Order
        Get
            Return mData.Order
        End Get
        Set(ByVal value As String)
            mData.Order = value
        End Set
    End Property

    Private Property ISAFObject_Filter() As String Implements ISAFObject.Filter
        Get
            Return mData.Filter
        End Get
        Set(ByVal value As String)
            mData.Filter = value
        End Set
    End Property

    Private Property ISAFObject_Query() As String Implements ISAFObject.Query
        Get
            Return mData.Query
        End Get
        Set(ByVal value As String)
            mData.Query = value
        End Set
    End Property

    Private ReadOnly Property ISAFObject_BOF() As Boolean Implements ISAFObject.BOF
        Get
            Return mData.BOF
        End Get
    End Property

    Private ReadOnly Property ISAFObject_EOF() As Boolean Implements ISAFObject.EOF
        Get
            Return mData.EOF
        End Get
    End Property

    ''' <summary>
    ''' On failure the inner error text is copied into mErrorDescription and False is returned; past
    ''' that check the result is True, whether or not the cursor is at EOF.
    ''' </summary>
    Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            Dim lIV As Boolean
            lIV = mData.IsValid
            If Not lIV Then
                ' The copy is needed because the Attributes getter answers
                ' saObjAttErrorDescription from mErrorDescription instead of asking mData.
                mErrorDescription = mData.Attributes(saObjAttErrorDescription)
                Return False
            End If
            If mData.EOF Then Return True
            Return lIV
        End Get
    End Property

    Private Property ISAFObject_Bookmark() As Object Implements ISAFObject.Bookmark
        Get
            Return mData.Bookmark
        End Get
        Set(ByVal value As Object)
            mData.Bookmark = value
        End Set
    End Property

    ''' <summary>
    ''' Five attribute indexes are answered here and all others come from mData; the setter writes
    ''' every index to mData, so setting one of these five does not change what the getter returns.
    ''' </summary>
    Private Property ISAFObject_Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            Select Case index
                ' A new params set is built on every read: ID as clustered and primary key, then
                ' one index per foreign key, named I_FQDescRow_ plus the column and holding that
                ' column under Field_1. The 13 entries match the fields marked IndexCSIdx in
                ' InitFields.
                Case saObjAttClusteredFields
                    'MELLARIA SAF Field Cluster Block - Do not modify----
                    Dim fsp As ISAFParams
                    fsp = mSAFConnect.Parent.newISAFParams
                    With fsp
                        ParamsValue(fsp, {"Clustered"}) = "ID"
                        ParamsValue(fsp, {"Primary"}) = "ID"
                        ParamsValue(fsp, {"I_FQDescRow_IDFRDESCRIPTION", "Field_1"}) = "IDFRDESCRIPTION"
                        ParamsValue(fsp, {"I_FQDescRow_IDCOL1FORMULA", "Field_1"}) = "IDCOL1FORMULA"
                        ParamsValue(fsp, {"I_FQDescRow_IDCOL2FORMULA", "Field_1"}) = "IDCOL2FORMULA"
                        ParamsValue(fsp, {"I_FQDescRow_IDCOL3FORMULA", "Field_1"}) = "IDCOL3FORMULA"
                        ParamsValue(fsp, {"I_FQDescRow_IDCOL4FORMULA", "Field_1"}) = "IDCOL4FORMULA"
                        ParamsValue(fsp, {"I_FQDescRow_IDCOL5FORMULA", "Field_1"}) = "IDCOL5FORMULA"
                        ParamsValue(fsp, {"I_FQDescRow_IDCOL6FORMULA", "Field_1"}) = "IDCOL6FORMULA"
                        ParamsValue(fsp, {"I_FQDescRow_IDCOL7FORMULA", "Field_1"}) = "IDCOL7FORMULA"
                        ParamsValue(fsp, {"I_FQDescRow_IDCOL8FORMULA", "Field_1"}) = "IDCOL8FORMULA"
                        ParamsValue(fsp, {"I_FQDescRow_IDCOL9FORMULA", "Field_1"}) = "IDCOL9FORMULA"
                        ParamsValue(fsp, {"I_FQDescRow_IDCOL10FORMULA", "Field_1"}) = "IDCOL10FORMULA"
                        ParamsValue(fsp, {"I_FQDescRow_IDCOL11FORMULA", "Field_1"}) = "IDCOL11FORMULA"
                        ParamsValue(fsp, {"I_FQDescRow_IDFRTAXONOMY", "Field_1"}) = "IDFRTAXONOMY"
                    End With
                    Return fsp
                    'MELLARIA SAF Field Cluster Block End - Do not modify----
                Case saObjAttSubItems
                    ' A 1 x 3 array (indexes 0..0 by 0..2): one sub-item row holding the child
                    ' type name, its key column that points back to this row's ID, and False.
                    Dim subItems(0, 2) As Object
                    subItems(0, 0) = "FQDescCustomRow"
                    subItems(0, 1) = "IDFQDESCROW"
                    subItems(0, 2) = False
                    Return subItems
                Case saObjAttErrorDescription
                    Return mErrorDescription
                ' Both this flag and the child-sort flag are fixed at False here and never read
                ' from mData.
                Case saObjAttChangesCanBeRolledBack
                    Return False
                Case saObjAttMaintainChildsSortIndex
                    Return False
                ' Any index not listed above, including values set earlier through the setter, is
                ' read back from mData.
                Case Else
                    Return mData.Attributes(index)
            End Select
        End Get
        Set(ByVal value As Object)
            ' The same split as in the Field setter: non-string objects are assigned by reference,
            ' everything else through let_Attributes.
            If IsReference(value) AndAlso Not TypeOf (value) Is String Then
                mData.Attributes(index) = value
            Else
                mData.let_Attributes(index, value)
            End If
        End Set
    End Property

    Private Property ISAFObject_Tag() As Object Implements ISAFObject.Tag
        Get
            Return mData.Tag
        End Get
        Set(ByVal value As Object)
            mData.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' The first assignment creates mData, sets this wrapper as its Parent, gives it the connection
    ''' and then builds the fields; InitFields needs mData.Fields, so it must come after creation.
    ''' </summary>
    Private Property ISAFObject_SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            Return mSAFConnect
        End Get
        Set(ByVal value As ISAFConnect)
            mSAFConnect = value
            ' The guard makes the inner object and its fields get created only once; later
            ' assignments replace mSAFConnect alone and leave mData's own connection as it was
            ' first set.
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl()
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If

        End Set
    End Property


    ''' <summary>
    ''' Parent is stored here only and does not affect mData or the field links.
    ''' </summary>
    Private Property ISAFObject_Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            Return mParent
        End Get
        Set(ByVal value As ISAFObject)
            mParent = value
        End Set
    End Property


End Class
