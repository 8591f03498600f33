REM SAF Financial Report Package : FPReportRow
Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.ServFunctions
Imports Mellaria.SAF.SAFParamsTypeLib
''' <summary>
''' The COM attributes expose no class interface of their own and make ISAFObject the default
''' interface. Every member below is Private and is reached only through Implements, so COM and .NET
''' callers must hold the object as ISAFObject.
''' </summary>
<ClassInterface(ClassInterfaceType.None)>
<ComVisible(True)>
<ProgId("FPReportRow_NET.FPReportRow")>
<ComDefaultInterface(GetType(ISAFObject))>
Public Class FPReportRow
    Implements ISAFObject
''' <summary>
''' Connection set through the SAFConnect property. Execute and the attrGetStructure branch of
''' Attributes both read it, so it must be assigned before either is called.
''' </summary>
Private mSAFConnect As ISAFConnect
''' <summary>
''' Inner object created on the first SAFConnect assignment. Nearly every member forwards to it, so
''' it stays Nothing, and those calls fail, until SAFConnect has been set.
''' </summary>
Private mData As ISAFObject
''' <summary>
''' Kept only for the Parent property. The inner object's Parent is set to this wrapper instead, so
''' this value is never passed down.
''' </summary>
Private mParent As ISAFObject
''' <summary>
''' Filled by IsValid when inner validation fails and returned by Attributes(attrValidateError). It
''' starts empty, and a later successful validation does not clear it, so it keeps the last failure
''' text.
''' </summary>
Private mErrorDescription As String = ""


''' <summary>
''' Always calls the inner Execute with pID 0; any ID travels inside params. When the caller passes
''' no params, a fresh set is built from the connection's parent. For example, Execute("X", , 42)
''' builds params holding 42 under the ID/1 path, and because params is ByRef, the caller gets that
''' object back. When params is supplied, pID is ignored.
''' </summary>
Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
    If params Is Nothing Then
        params = mSAFConnect.Parent.newISAFParams
        If pID <> 0 Then
            ' Only a nonzero pID is written, so the default of 0 leaves the new params empty.
            ParamsValue(params, New String() {"ID", "1"}) = pID
        End If
    End If

    Return mData.Execute(name, params, 0)


End Function

''' <summary>
''' Defines the record structure of the inner object: the key, flags, calculated columns,
''' foreign-key columns and linked-object fields, followed by the base query. It is called only from
''' the SAFConnect setter, right after the inner object is created.
''' </summary>
Private Sub InitFields()
    Dim field As ISAFField
    Dim fields As ISAFFields
    fields = mData.Fields
    ' Clearing first means a rebuild starts from an empty list instead of appending a second copy
    ' of every field.
    fields.Clear()
    ' Each field follows the same cycle of newField, configure, then Add. The single variable is
    ' reused, so each field must be added before the next newField replaces it.
    field = fields.newField
    With field
        .Name = "ID"
        .FType = SAFDataType.typeInt32
        .Attributes(ISAFFieldAttributeEnum.attrPrimaryKey) = True
        .Attributes(ISAFFieldAttributeEnum.attrMandatory) = True
        .IndexType = IndexTypeEnum.indexPrimary
        End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "SYS_FLAGS"
        .FType = SAFDataType.typeInt16
        .Attributes(ISAFFieldAttributeEnum.attrMandatory) = True
    End With
    fields.Add(field)
    ' Calculated and read-only string capped at 127 characters, the same settings the NAME columns
    ' below use.
    field = fields.newField
    With field
        .Name = "EXTRASNUMS"
        .FType = SAFDataType.typeString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.attrReadOnly) = True
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    ' Calculated but, unlike the NAME columns, not marked read-only, so it can be written.
    field = fields.newField
    With field
        .Name = "COLMEMO"
        .FType = SAFDataType.typeMemo
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    ' Eleven VALUE/NAME pairs follow, declared from 9 down to 1 and then 11 and 10. Each VALUE is
    ' a writable calculated numeric, and each NAME is a read-only calculated string of up to 127
    ' characters.
    field = fields.newField
    With field
        .Name = "COL9VALUE"
        .FType = SAFDataType.typeNumeric
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL9NAME"
        .FType = SAFDataType.typeString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.attrReadOnly) = True
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL8VALUE"
        .FType = SAFDataType.typeNumeric
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL8NAME"
        .FType = SAFDataType.typeString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.attrReadOnly) = True
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL7VALUE"
        .FType = SAFDataType.typeNumeric
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL7NAME"
        .FType = SAFDataType.typeString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.attrReadOnly) = True
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL6VALUE"
        .FType = SAFDataType.typeNumeric
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL6NAME"
        .FType = SAFDataType.typeString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.attrReadOnly) = True
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL5VALUE"
        .FType = SAFDataType.typeNumeric
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL5NAME"
        .FType = SAFDataType.typeString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.attrReadOnly) = True
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL4VALUE"
        .FType = SAFDataType.typeNumeric
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL4NAME"
        .FType = SAFDataType.typeString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.attrReadOnly) = True
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL3VALUE"
        .FType = SAFDataType.typeNumeric
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL3NAME"
        .FType = SAFDataType.typeString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.attrReadOnly) = True
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL2VALUE"
        .FType = SAFDataType.typeNumeric
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL2NAME"
        .FType = SAFDataType.typeString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.attrReadOnly) = True
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL1VALUE"
        .FType = SAFDataType.typeNumeric
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL1NAME"
        .FType = SAFDataType.typeString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.attrReadOnly) = True
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL11VALUE"
        .FType = SAFDataType.typeNumeric
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL11NAME"
        .FType = SAFDataType.typeString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.attrReadOnly) = True
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL10VALUE"
        .FType = SAFDataType.typeNumeric
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "COL10NAME"
        .FType = SAFDataType.typeString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.attrReadOnly) = True
        .Attributes(ISAFFieldAttributeEnum.attrCalculated) = True
    End With
    fields.Add(field)
    ' Mandatory and insert-only, with a secondary index. This matches the I_FPReportRow_IDFPREPORT
    ' index on IDFPREPORT that Attributes(attrGetStructure) reports.
    field = fields.newField
    With field
        .Name = "IDFPREPORT"
        .FType = SAFDataType.typeInt32
        .Attributes(ISAFFieldAttributeEnum.attrMandatory) = True
        .Attributes(ISAFFieldAttributeEnum.attrOnlyInsert) = True
        .IndexType = IndexTypeEnum.indexSecondary
    End With
    fields.Add(field)
    ' This key and the next two, IDSAFUSER and IDFRTAXONOMY, are mandatory and insert-only like
    ' IDFPREPORT, but they are declared without an index.
    field = fields.newField
    With field
        .Name = "IDFRTAXONOMYPERIOD"
        .FType = SAFDataType.typeInt32
        .Attributes(ISAFFieldAttributeEnum.attrMandatory) = True
        .Attributes(ISAFFieldAttributeEnum.attrOnlyInsert) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "IDSAFUSER"
        .FType = SAFDataType.typeInt32
        .Attributes(ISAFFieldAttributeEnum.attrMandatory) = True
        .Attributes(ISAFFieldAttributeEnum.attrOnlyInsert) = True
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "IDFRTAXONOMY"
        .FType = SAFDataType.typeInt32
        .Attributes(ISAFFieldAttributeEnum.attrMandatory) = True
        .Attributes(ISAFFieldAttributeEnum.attrOnlyInsert) = True
    End With
    fields.Add(field)
    ' Object field that resolves the parent report. LinkProperty pairs the linked object's ID with
    ' this row's IDFPREPORT to fill the ID=<?> query, and the two link flags are added together.
    ' The FRTAXONOMYPERIOD, SAFUSER and FRTAXONOMY fields below repeat this shape with their own
    ' key columns.
    field = fields.newField
    With field
        .Name = "FPREPORT"
        .FType = SAFDataType.typeObject
        .LinkObject = "FPREPORT"
        .LinkAttributes = (LinkAttributeEnum.linkNoPersistent + LinkAttributeEnum.linkClusteredResultSet)
        .LinkQuery = "ID=<?>"
        With .LinkProperty
            .Name = "ID"
            .Value = "IDFPREPORT"
        End With
    End With
    fields.Add(field)
    ' Links in the opposite direction: the child's IDFPREPORTROW is matched to this row's ID, and
    ' the fields are marked as clustered members rather than non-persistent. This matches the
    ' table and key column reported by Attributes(attrGetCustomAttributesStructure).
    field = fields.newField
    With field
        .Name = "FPREPORTCUSTOMROW"
        .FType = SAFDataType.typeObject
        .LinkObject = "FPREPORTCUSTOMROW"
        .LinkAttributes = (LinkAttributeEnum.linkClustered + LinkAttributeEnum.linkMembers)
        .LinkQuery = "IDFPREPORTROW=<?>"
        With .LinkProperty
            .Name = "IDFPREPORTROW"
            .Value = "ID"
        End With
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "FRTAXONOMYPERIOD"
        .FType = SAFDataType.typeObject
        .LinkObject = "FRTAXONOMYPERIOD"
        .LinkAttributes = (LinkAttributeEnum.linkNoPersistent + LinkAttributeEnum.linkClusteredResultSet)
        .LinkQuery = "ID=<?>"
        With .LinkProperty
            .Name = "ID"
            .Value = "IDFRTAXONOMYPERIOD"
        End With
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "SAFUSER"
        .FType = SAFDataType.typeObject
        .LinkObject = "SAFUSER"
        .LinkAttributes = (LinkAttributeEnum.linkNoPersistent + LinkAttributeEnum.linkClusteredResultSet)
        .LinkQuery = "ID=<?>"
        With .LinkProperty
            .Name = "ID"
            .Value = "IDSAFUSER"
        End With
    End With
    fields.Add(field)
    field = fields.newField
    With field
        .Name = "FRTAXONOMY"
        .FType = SAFDataType.typeObject
        .LinkObject = "FRTAXONOMY"
        .LinkAttributes = (LinkAttributeEnum.linkNoPersistent + LinkAttributeEnum.linkClusteredResultSet)
        .LinkQuery = "ID=<?>"
        With .LinkProperty
            .Name = "ID"
            .Value = "IDFRTAXONOMY"
        End With
    End With
    fields.Add(field)

    ' Base query for the inner object. The Query property setter can replace it later.
    mData.Query = "SELECT * FROM FPREPORTROW"
End Sub

''' <summary>
''' This method and the record operations and navigation methods below return the inner object's
''' result unchanged. Each one therefore needs SAFConnect to have been set first.
''' </summary>
Private Function ISAFObject_CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
    Return mData.CancelUpdate()
End Function

Private Function ISAFObject_AddNew() As Boolean Implements ISAFObject.AddNew
    Return mData.AddNew
End Function

Private Function ISAFObject_Update() As Boolean Implements ISAFObject.Update
    Return mData.Update
End Function


Private Function ISAFObject_Delete() As Boolean Implements ISAFObject.Delete
    Return mData.Delete
End Function

''' <summary>
''' The offset and the optional start bookmark are passed through as given, with the defaults left
''' to the inner Move.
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
''' Reports the inner object's count with no adjustment.
''' </summary>
Private ReadOnly Property ISAFObject_Count() As Integer Implements ISAFObject.Count
    Get
        Return mData.Count
    End Get
End Property


'/// <summary>
'/// Metodo Requery
'/// </summary>
Private Function ISAFObject_Requery( _
    Optional ByVal memberQuery As Boolean = True, _
    Optional ByVal deep As Boolean = False, _
    Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
    ' The defaults here (member query on, not deep, not local) apply when the caller omits the
    ' arguments. They are then passed on explicitly.
    Return mData.Requery(memberQuery, deep, localQuery)
End Function


Private Function ISAFObject_Find( _
    ByVal vFind As String, _
    Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.findForward) As Boolean Implements ISAFObject.Find


    ' The search expression and direction go to the inner object untouched. Forward is the
    ' default.
    Return mData.Find(vFind, direction)
End Function


Private Function ISAFObject_ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
    ' Replaces the inner field set, so it can override the structure that InitFields built.
    Return mData.ChangeStructure(newFields)

End Function

Private ReadOnly Property ISAFObject_LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
    Get
      ' Returns the inner object's link property, not one built for this row.
      Return mData.LinkProperty
    End Get
End Property


'/// <summary>
'/// Metodo GetRows
'/// </summary>
Private Function ISAFObject_GetRows( _
    Optional ByVal rows As Integer = -1, _
    Optional ByVal start As Object = Nothing, _
    Optional ByVal fields As Object = Nothing, _
    Optional ByVal includeBookmarks As Boolean = True _
    ) As Object Implements ISAFObject.GetRows
    ' The defaults here (rows -1, no start, no field list, bookmarks included) are forwarded
    ' explicitly to the inner GetRows.
    Return mData.GetRows(rows, start, fields, includeBookmarks)
End Function


Private ReadOnly Property ISAFObject_Fields() As ISAFFields Implements ISAFObject.Fields
    Get
        Return mData.Fields
    End Get
End Property


''' <summary>
''' The getter forwards directly. The setter takes one of three paths: object references go through
''' reference assignment, dotted names are routed to a linked object, and everything else uses
''' let_Field.
''' </summary>
Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
    Get
        Return mData.Field(pIndex)
    End Get
    Set(ByVal value As Object)

        ' IsReference is also true for strings, so the extra test keeps text values on the let
        ' path below.
        If IsReference(value) AndAlso Not TypeOf value Is String Then
            mData.Field(pIndex) = value
            Exit Property
        End If
        ' For "SAFUSER.NAME" the dot sits at position 8. Left(pIndex, 7) gives "SAFUSER", and Mid
        ' from 9 gives "NAME", which is set on the object returned by the SAFUSER field. Only the
        ' first dot splits the name here.
        If InStr(1, pIndex, ".") > 0 Then
            ' The setter never turns attrModeParams off again, so it stays set on the inner object
            ' after any dotted assignment.
            mData.let_Attributes(ISAFObjectAttributeEnum.attrModeParams, True)
            Dim idx As Integer
            idx = InStr(1, pIndex, ".")
            Dim obj As ISAFObject
            obj = mData.Field(Left(pIndex, idx - 1))
            obj.Field(Mid(pIndex, idx + 1)) = value
        Else
            mData.let_Field(pIndex, value)
        End If
    End Set
End Property


Private Property ISAFObject_Order() As String Implements ISAFObject.Order
    Get
        Return mData.Order
    End Get
    Set(ByVal value As String)
        ' Forwards to the inner Order without checking the value.
        mData.Order = value
    End Set
End Property


Private Property ISAFObject_Filter() As String Implements ISAFObject.Filter
    Get
        Return mData.Filter
    End Get
    Set(ByVal value As String)
        ' Forwards to the inner Filter without checking the value.
        mData.Filter = value
    End Set
End Property

Private Property ISAFObject_Query() As String Implements ISAFObject.Query
    Get
        Return mData.Query
    End Get
    Set(ByVal value As String)
        ' Replaces the SELECT set in InitFields for later queries.
        mData.Query = value
    End Set
End Property


Private ReadOnly Property ISAFObject_BOF() As Boolean Implements ISAFObject.BOF
    Get
        ' Mirrors the inner BOF flag directly.
        Return mData.BOF
    End Get
End Property

Private ReadOnly Property ISAFObject_EOF() As Boolean Implements ISAFObject.EOF
    Get
        Return mData.EOF
    End Get
End Property

''' <summary>
''' When inner validation fails, the inner validation error is copied into mErrorDescription so
''' attrValidateError can return it. When validation passes, the result is True whether or not the
''' inner object is at EOF.
''' </summary>
Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
    Get
        Dim bResult As Boolean
        bResult = mData.IsValid
        If Not bResult Then
            ' CStr turns a Nothing attribute into an empty string.
            mErrorDescription = CStr(mData.Attributes(ISAFObjectAttributeEnum.attrValidateError))
            Return False
        End If

        If mData.EOF Then
            Return True
        End If
        Return bResult
    End Get
End Property


Private Property ISAFObject_Bookmark() As Object Implements ISAFObject.Bookmark
    Get
        ' Forwards directly, so bookmarks are whatever the inner object produces and accepts.
        Return mData.Bookmark
    End Get
    Set(ByVal value As Object)
        mData.Bookmark = value
    End Set
End Property

''' <summary>
''' Five attributes are answered here and all others are forwarded. attrGetStructure builds new
''' params on each call: ID is both clustered and primary, and IDFPREPORT is Field_1 of the
''' secondary index. attrValidateError returns the local text, not the inner attribute.
''' </summary>
Private Property ISAFObject_Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
    Get
        Select Case index
            Case ISAFObjectAttributeEnum.attrGetStructure
                Dim params As ISAFParams
                params = mSAFConnect.Parent.newISAFParams()
                ParamsValue(params, New String() {"Clustered"}) = "ID"
                ParamsValue(params, New String() {"Primary"}) = "ID"
                ParamsValue(params, New String() {"I_FPReportRow_IDFPREPORT", "Field_1"}) = "IDFPREPORT"
                Return params
            Case ISAFObjectAttributeEnum.attrGetCustomAttributesStructure
                ' VB array bounds are inclusive, so (0, 2) is one row of three cells.
                Dim customRows(0, 2) As Object
                customRows(0, 0) = "FPReportCustomRow" '//Table Name
                customRows(0, 1) = "IDFPREPORTROW" '//Key Column of the multiselection
                customRows(0, 2) = False '//Is Read Only
                Return customRows
            Case ISAFObjectAttributeEnum.attrValidateError
                Return mErrorDescription
            Case ISAFObjectAttributeEnum.attrIsEmbedded
                Return False
            Case ISAFObjectAttributeEnum.attrIsLoggable
                Return False
        End Select
        Return mData.Attributes(index)
    End Get
   
    Set(ByVal value As Object)
        ' Uses the same split as the Field setter. Setting attrValidateError goes to the inner
        ' object, but the getter still returns mErrorDescription.
        If IsReference(value) AndAlso Not TypeOf value Is String Then
            mData.Attributes(index) = value
            Exit Property
        End If
        mData.let_Attributes(index, value)
    End Set
End Property

Private Property ISAFObject_Tag() As Object Implements ISAFObject.Tag
    Get
        ' Forwards directly, so any tag is stored on the inner object.
        Return mData.Tag
    End Get
    Set(ByVal value As Object)
        mData.Tag = value
    End Set
End Property


''' <summary>
''' Every assignment stores the connection, but only the first one creates the inner object. That
''' object gets its Parent and connection before InitFields runs. Later assignments update
''' mSAFConnect but leave the inner object's connection as it was.
''' </summary>
Private Property ISAFObject_SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
    Get
        Return mSAFConnect
    End Get
    Set(ByVal value As ISAFConnect)
        mSAFConnect = value
      
        If mData Is Nothing Then
            mData = mSAFConnect.GetISAFObjectImpl()
            mData.Parent = Me
            mData.SAFConnect = mSAFConnect
            InitFields()
        End If
    End Set
End Property


''' <summary>
''' Stores and returns the caller's parent. This value is never forwarded to the inner object.
''' </summary>
Private Property ISAFObject_Parent() As ISAFObject Implements ISAFObject.Parent
    Get
        Return mParent
    End Get
    Set(ByVal value As ISAFObject)
        mParent = value
    End Set
End Property


''' <summary>
''' Fixed type name, independent of the inner object.
''' </summary>
Private ReadOnly Property SAFType() As String Implements ISAFObject.SAFType
    Get
        Return "FPReportRow"
    End Get
End Property

''' <summary>
''' Forwards to the inner Init, so SAFConnect must have been assigned before this is called.
''' </summary>
Private Function Init() As Boolean Implements ISAFObject.Init
    Return mData.Init
End Function
End Class
