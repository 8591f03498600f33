' Wraps a tax-taxonomy substitution record set around an inner ISAFObject that it obtains from the
' connection, and exposes it to COM through ISAFObject. Nothing works until SAFConnect is
' assigned: that setter creates the inner object mData, makes this instance its parent and runs
' InitFields to define the fields and base query. Almost every member then forwards straight to
' mData. The exceptions are Attributes, which answers index layout, error text and dynamic-member
' flags locally, and IsValid, which stores the inner error text so Attributes can return it. Field
' writes with a dotted name are routed into a linked object.
Imports SAFLib = Mellaria.SAF.SAFTypeLibNET
Imports Params = Mellaria.SAF.SAFParamsTypeLib
Imports SA = Mellaria.SAF.ServFunctions.SAFServFunctions
''' <summary>
''' ClassInterfaceType.None suppresses the automatic class interface, so COM clients created through
''' this ProgId see only ISAFObject, which is also the default interface.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ProgId("FRTaxonomySubst_NET.FRTaxonomySubst")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(SAFLib.ISAFObject))> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class FRTaxonomySubst
Implements SAFLib.ISAFObject

''' <summary>
''' mData stays Nothing until SAFConnect is first set, so any member that touches it before then
''' throws a NullReferenceException. mParent is only stored and returned, while mData's own parent
''' is this wrapper.
''' </summary>
Private mSAFConnect As SAFLib.ISAFConnect, mData As SAFLib.ISAFObject, mParent As SAFLib.ISAFObject
''' <summary>
''' Written only by IsValid when the inner check fails, and read back through
''' Attributes(ISAFObjectError).
''' </summary>
Private mErrorDescription As String = ""

''' <summary>
''' Has no commands of its own: every name reaches mData.Execute. The only local work is supplying a
''' params object when the caller passed none.
''' </summary>
Private Function ISAFObject_Execute(name As String, Optional ByRef params As Params.ISAFParams = Nothing, Optional pID As Integer = 0) As Object Implements SAFLib.ISAFObject.Execute
    If params Is Nothing Then
        ' Needs mSAFConnect to be set already. Because params is ByRef, the caller receives the
        ' newly created object.
        params = mSAFConnect.Parent.newISAFParams
        If pID <> 0 Then
            ' Runs only for a nonzero pID, so a call with pID = 0 and no params forwards an empty
            ' params object.
            SA.ParamsValue(params, "ID", "1") = pID
        End If
    End If
    Select Case name
    Case Else
         ISAFObject_Execute = mData.Execute(name, params)
    End Select
End Function

''' <summary>
''' Rebuilds the field list from scratch, in the order added, and sets the base query. It is called
''' once, when the first connection is assigned.
''' </summary>
Private Sub InitFields()
    Dim fields As SAFLib.ISAFFields, field As SAFLib.ISAFField, prop As SAFLib.ISAFProperty

    With mData
        'Define Fields
        fields = .Fields
        ' Clearing first means the inner object ends up with exactly these fields, whatever it
        ' started with.
        fields.Clear
        field = fields.newField
        With field
        .Name = "ID"
        .FType = SAFLib.SAFDataType.saGuid
        .Attributes(SAFLib.ISAFFieldAttributeEnum.ISAFFieldMustNotifyChanges) = True
        .Attributes(SAFLib.ISAFFieldAttributeEnum.ISAFFieldSystem) = True
        ' ID carries the clustered index. This matches the "Clustered" and "Primary" entries that
        ' Attributes reports for ISAFObjectIndexes.
        .IndexType = SAFLib.IndexTypeEnum.saClusteredIndex
        End With
        fields.Add(field)

        field = fields.newField
        With field
        .Name = "SYS_FLAGS"
        .FType = SAFLib.SAFDataType.saShortSInt
        .Attributes(SAFLib.ISAFFieldAttributeEnum.ISAFFieldSystem) = True
        End With
        fields.Add(field)

        field = fields.newField
        With field
        .Name = "TAGNAME"
        .FType = SAFLib.SAFDataType.saString
        .Size = 255
        ' TAGNAME, SAFINDEX and NAME are all marked NoSerialize, while the ID and key fields are
        ' not.
        .Attributes(SAFLib.ISAFFieldAttributeEnum.ISAFFieldNoSerialize) = True
        End With
        fields.Add(field)

        field = fields.newField
        With field
        .Name = "SAFINDEX"
        .FType = SAFLib.SAFDataType.saString
        .Size = 127
        .Attributes(SAFLib.ISAFFieldAttributeEnum.ISAFFieldIndex) = True
        .Attributes(SAFLib.ISAFFieldAttributeEnum.ISAFFieldNoSerialize) = True
        End With
        fields.Add(field)

        field = fields.newField
        With field
        .Name = "NAME"
        .FType = SAFLib.SAFDataType.saString
        .Size = 127
        .Attributes(SAFLib.ISAFFieldAttributeEnum.ISAFFieldIndex) = True
        .Attributes(SAFLib.ISAFFieldAttributeEnum.ISAFFieldNoSerialize) = True
        End With
        fields.Add(field)

        field = fields.newField
        With field
        ' The three Guid key fields are system, history-tracked and indexed. Each one has a
        ' matching named index in Attributes and feeds one of the link fields below.
        .Name = "IDFRTAXONOMY"
        .FType = SAFLib.SAFDataType.saGuid
        .Attributes(SAFLib.ISAFFieldAttributeEnum.ISAFFieldSystem) = True
        .Attributes(SAFLib.ISAFFieldAttributeEnum.ISAFFieldHistory) = True
        .IndexType = SAFLib.IndexTypeEnum.saIndex
        End With
        fields.Add(field)

        field = fields.newField
        With field
        .Name = "IDELEMENT"
        .FType = SAFLib.SAFDataType.saGuid
        .Attributes(SAFLib.ISAFFieldAttributeEnum.ISAFFieldSystem) = True
        .Attributes(SAFLib.ISAFFieldAttributeEnum.ISAFFieldHistory) = True
        .IndexType = SAFLib.IndexTypeEnum.saIndex
        End With
        fields.Add(field)

        field = fields.newField
        With field
        .Name = "IDDIMENSION"
        .FType = SAFLib.SAFDataType.saGuid
        .Attributes(SAFLib.ISAFFieldAttributeEnum.ISAFFieldSystem) = True
        .Attributes(SAFLib.ISAFFieldAttributeEnum.ISAFFieldHistory) = True
        .IndexType = SAFLib.IndexTypeEnum.saIndex
        End With
        fields.Add(field)


        ' Object-typed link field: the link query "ID=<?>" is filled from the link property, whose
        ' Name is the target key and whose Value names the local field holding it, here
        ' IDFRTAXONOMY.
        field = fields.newField
        With field 
        .Name = "FRTAXONOMY"
        .FType = SAFLib.SAFDataType.saObject
        .LinkObject = "FRTAXONOMY"
        .LinkAttributes = SAFLib.LinkAttributeEnum.ISAFLinkObject
        .LinkQuery = "ID=<?>"
        prop = .LinkProperty
        prop.Name = "ID"
        prop.Value = "IDFRTAXONOMY"
        End With
        fields.Add(field)

        field = fields.newField
        With field 
        .Name = "ELEMENT"
        .FType = SAFLib.SAFDataType.saObject
        ' ELEMENT and DIMENSION use the same linked object name as FRTAXONOMY; they differ only in
        ' which local Guid field supplies the ID.
        .LinkObject = "FRTAXONOMY"
        .LinkAttributes = SAFLib.LinkAttributeEnum.ISAFLinkObject
        .LinkQuery = "ID=<?>"
        prop = .LinkProperty
        prop.Name = "ID"
        prop.Value = "IDELEMENT"
        End With
        fields.Add(field)

        field = fields.newField
        With field 
        .Name = "DIMENSION"
        .FType = SAFLib.SAFDataType.saObject
        .LinkObject = "FRTAXONOMY"
        .LinkAttributes = SAFLib.LinkAttributeEnum.ISAFLinkObject
        .LinkQuery = "ID=<?>"
        prop = .LinkProperty
        prop.Name = "ID"
        prop.Value = "IDDIMENSION"
        End With
        fields.Add(field)

        ' Set after the fields are defined, so the inner object has its structure before any Init
        ' or Requery runs against this query.
        .Query = "SELECT * FROM FRTAXONOMYSUBST"
    End With
End Sub

Private ReadOnly Property ISAFObject_SAFType As String Implements SAFLib.ISAFObject.SAFType
    Get
        ISAFObject_SAFType = "FRTaxonomySubst"
    End Get
End Property

''' <summary>
''' From here to Parent, members without comments forward to mData and return its result unchanged.
''' </summary>
Private Function ISAFObject_Init() As Boolean Implements SAFLib.ISAFObject.Init
    Return mData.Init()
End Function

Private Function ISAFObject_AddNew() As Boolean Implements SAFLib.ISAFObject.AddNew
    Return mData.AddNew()
End Function

Private Function ISAFObject_Update() As Boolean Implements SAFLib.ISAFObject.Update
    Return mData.Update
End Function

Private Function ISAFObject_CancelUpdate() As Boolean Implements SAFLib.ISAFObject.CancelUpdate
    Return mData.CancelUpdate()
End Function

Private Function ISAFObject_Delete() As Boolean Implements SAFLib.ISAFObject.Delete
    Return mData.Delete()
End Function

Private Function ISAFObject_Move(off As Integer, Optional start As Object = Nothing) As Boolean Implements SAFLib.ISAFObject.Move
    Return mData.Move(off, start)
End Function

Private Function ISAFObject_FirstRec() As Boolean Implements SAFLib.ISAFObject.FirstRec
    Return mData.FirstRec()
End Function

Private Function ISAFObject_LastRec() As Boolean Implements SAFLib.ISAFObject.LastRec
    Return mData.LastRec()
End Function

Private Function ISAFObject_PrevRec() As Boolean Implements SAFLib.ISAFObject.PrevRec
    Return mData.PrevRec()
End Function

Private Function ISAFObject_NextRec() As Boolean Implements SAFLib.ISAFObject.NextRec
    Return mData.NextRec()
End Function

Private ReadOnly Property ISAFObject_Count As Integer Implements SAFLib.ISAFObject.Count
    Get
        Return mData.Count()
    End Get
End Property

Private Function ISAFObject_Requery(Optional memberQuery As Boolean = True, Optional deep As Boolean = False, Optional localQuery As Boolean = False) As Boolean Implements SAFLib.ISAFObject.Requery
    Return mData.Requery(memberQuery, deep, localQuery)
End Function

Private Function ISAFObject_Find(vFind As String, Optional direction As SAFLib.SAFFindDirectionEnum = SAFLib.SAFFindDirectionEnum.saFindDown) As Boolean Implements SAFLib.ISAFObject.Find
    Return mData.Find(vFind, direction)
End Function

Private Function ISAFObject_ChangeStructure(newFields As SAFLib.ISAFFields) As Boolean Implements SAFLib.ISAFObject.ChangeStructure
    Return mData.ChangeStructure(newFields)
End Function

Private ReadOnly Property ISAFObject_LinkProperty As SAFLib.ISAFProperty Implements SAFLib.ISAFObject.LinkProperty
    Get
        Return mData.LinkProperty
    End Get
End Property

''' <summary>
''' rows = -1 and the other defaults are passed through as given, so their meaning is whatever
''' mData.GetRows gives them.
''' </summary>
Private Function ISAFObject_GetRows(Optional rows As Integer = -1, Optional start As Object = Nothing, Optional fields As Object = Nothing, Optional includeBookmarks As Boolean = True) As Object Implements SAFLib.ISAFObject.GetRows
    Return mData.GetRows(rows, start, fields, includeBookmarks)
End Function

Private ReadOnly Property ISAFObject_Fields As SAFLib.ISAFFields Implements SAFLib.ISAFObject.Fields
    Get
        Return mData.Fields()
    End Get
End Property

''' <summary>
''' The getter forwards directly. The setter separates COM Set from Let: non-string object
''' references use property assignment, while strings and other values use let_Field.
''' </summary>
Private Property ISAFObject_Field(pIndex As String) As Object Implements SAFLib.ISAFObject.Field
    Get
        Return mData.Field(pIndex)
    End Get
    
    Set
        If IsReference(Value) AndAlso Not TypeOf Value Is String Then
            mData.Field(pIndex) = Value
        Else
            ' A dotted name writes into a linked object. For "FRTAXONOMY.NAME" the dot is at
            ' position 11, so Left takes "FRTAXONOMY" and Mid takes "NAME". Only the first dot
            ' splits; any later dots stay in the remainder.
            If InStr(1, pIndex, ".") > 0 Then
                ' HideExceptions is switched on for mData before the link field is read, and it
                ' remains set after this setter returns.
                mData.let_Attributes(SAFLib.ISAFObjectAttributeEnum.ISAFObjectHideExceptions, True)
                Dim ppos As Integer, fld As SAFLib.ISAFObject
                ppos = InStr(1, pIndex, ".")
                ' The link field's value is treated as an ISAFObject, and the remaining path is
                ' assigned on it with a plain property assignment.
                fld =  mData.Field(Left(pIndex, ppos - 1))
                fld.Field(Mid(pIndex, ppos + 1)) = Value
            Else
                mData.let_Field(pIndex, Value)
            End If
        End If
    End Set
End Property

Private Property ISAFObject_Order As String Implements SAFLib.ISAFObject.Order
    Get
        Return mData.Order
    End Get
    Set
        mData.Order = Value
    End Set
End Property

Private Property ISAFObject_Filter As String Implements SAFLib.ISAFObject.Filter
    Get
        Return mData.Filter
    End Get
    Set
        mData.Filter = Value
    End Set
End Property

Private Property ISAFObject_Query As String Implements SAFLib.ISAFObject.Query
    Get
        Return mData.Query
    End Get
    Set
        mData.Query = Value
    End Set
End Property

Private ReadOnly Property ISAFObject_BOF As Boolean Implements SAFLib.ISAFObject.BOF
    Get
        Return mData.BOF
    End Get
End Property

Private ReadOnly Property ISAFObject_EOF As Boolean Implements SAFLib.ISAFObject.EOF
    Get
        Return mData.EOF
    End Get
End Property

''' <summary>
''' A failed inner check copies mData's error attribute into mErrorDescription and returns False.
''' Every other path returns True, whether or not the record set is at EOF.
''' </summary>
Private ReadOnly Property ISAFObject_IsValid As Boolean Implements SAFLib.ISAFObject.IsValid
    Get
        ISAFObject_IsValid = mData.IsValid
        If Not ISAFObject_IsValid Then
            mErrorDescription = CStr(mData.Attributes(SAFLib.ISAFObjectAttributeEnum.ISAFObjectError))
            Return False
        End If
        If mData.EOF Then Return True
        Return ISAFObject_IsValid
    End Get
End Property

Private Property ISAFObject_Bookmark As Object Implements SAFLib.ISAFObject.Bookmark
    Get
        Return mData.Bookmark
    End Get
    Set
        mData.Bookmark = Value
    End Set
End Property

''' <summary>
''' The index description is built as a new params object on each read. Each secondary index is
''' named I_FRTaxonomySubst_ plus its field, with that field stored under "Field_1".
''' </summary>
Private Property ISAFObject_Attributes(index As SAFLib.ISAFObjectAttributeEnum) As Object Implements SAFLib.ISAFObject.Attributes
    Get
        Select Case index
        Case SAFLib.ISAFObjectAttributeEnum.ISAFObjectIndexes
            Dim retPar As Params.ISAFParams = mSAFConnect.Parent.newISAFParams
            SA.ParamsValue(retPar, "Clustered") = "ID"
            SA.ParamsValue(retPar, "Primary") = "ID"
            SA.ParamsValue(retPar, "I_FRTaxonomySubst_IDFRTAXONOMY", "Field_1") = "IDFRTAXONOMY"
            SA.ParamsValue(retPar, "I_FRTaxonomySubst_IDELEMENT", "Field_1") = "IDELEMENT"
            SA.ParamsValue(retPar, "I_FRTaxonomySubst_IDDIMENSION", "Field_1") = "IDDIMENSION"
            Return retPar
        Case SAFLib.ISAFObjectAttributeEnum.ISAFObjectError
            Return mErrorDescription
        ' Reports that neither dynamic fields nor dynamic methods are supported, instead of asking
        ' mData.
        Case SAFLib.ISAFObjectAttributeEnum.ISAFObjectDynamicFields, SAFLib.ISAFObjectAttributeEnum.ISAFObjectDynamicMethods
            Return False
        Case  Else
            Return mData.Attributes(index)
        End Select
    End Get
    Set
        ' Uses the same reference-versus-value split as the Field setter, so object values are
        ' assigned and scalars go through let_Attributes.
        If IsReference(Value) AndAlso Not TypeOf Value Is String Then
            mData.Attributes(index) = Value
        Else
            mData.let_Attributes(index, Value)
        End If
    End Set
End Property

Private Property ISAFObject_Tag As Object Implements SAFLib.ISAFObject.Tag
    Get
        Return mData.Tag
    End Get
    Set
        mData.Tag = Value
    End Set
End Property

''' <summary>
''' Only the first assignment builds mData. Later assignments replace mSAFConnect here, but mData
''' keeps the connection it was given, and the fields are not redefined.
''' </summary>
Private Property ISAFObject_SAFConnect As SAFLib.ISAFConnect Implements SAFLib.ISAFObject.SAFConnect
    Get
        Return mSAFConnect
    End Get
    Set
        mSAFConnect = Value
        If mData Is Nothing Then
            ' Assigning Nothing as the first connection fails at this call, because the value is
            ' dereferenced before any check.
            mData = mSAFConnect.GetISAFObjectImpl
            mData.Parent = Me
            mData.SAFConnect = mSAFConnect
            InitFields()
        End If
    End Set
End Property

Private Property ISAFObject_Parent As SAFLib.ISAFObject Implements SAFLib.ISAFObject.Parent
    Get
        Return mParent
    End Get
    
    Set
        mParent = Value
    End Set
End Property
    
End Class
