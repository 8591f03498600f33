' Wraps an inner ISAFObject record set (mData), taken from the connection, as a COM-visible object
' for FRDESCRIPTIONCOL rows, and hands almost every navigation, edit and property call straight to
' it. Setting SAFConnect must come first: the first assignment creates mData, makes this object
' its parent, and builds the field schema and base query. Init then applies a default sort and
' opens the data. Execute sends "MoveRow" to a shared service routine and passes any other command
' name to mData. The Attributes getter answers index, relationship, error-text and check-flag
' queries itself and forwards all other attributes, while IsValid saves the inner error text so
' Attributes can report it later.
Option Compare Text
Option Explicit On
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' COM clients create this class by its ProgId and see ISAFObject as its default interface.
''' ClassInterfaceType.None generates no class interface, so COM reaches the private Implements
''' members only through ISAFObject, and the public MoveRow is not on a COM interface.
''' </summary>
<System.Runtime.InteropServices.ProgId("FRDescriptionCol_NET.FRDescriptionCol")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(ISAFObject))> _
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class FRDescriptionCol
    Implements ISAFObject

    ''' <summary>
    ''' Set only through the SAFConnect property. Init, Execute and the SAFHELPATTRIBUTES query all
    ''' read mSAFConnect.Parent, so each of them needs it assigned first.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Stays Nothing until SAFConnect is first set, and every delegating member dereferences it.
    ''' </summary>
    Private mData As ISAFObject
    ''' <summary>
    ''' Only stored and returned by Parent. It is not passed on to mData, whose parent is always
    ''' this wrapper.
    ''' </summary>
    Private mParent As ISAFObject
    ''' <summary>
    ''' Written only when IsValid fails and read back through Attributes(SAFERRORDESCRIPTION). A
    ''' later successful IsValid does not clear it, so the last failure text remains.
    ''' </summary>
    Private mErrorDescription As String = ""

    ''' <summary>
    ''' The default sort applies only when no order has been set, so an Order assigned before Init
    ''' is kept. Option Compare Text makes the empty-string test ignore case.
    ''' </summary>
    Private Function Init() As Boolean Implements ISAFObject.Init
        If mData.Order = "" Then
            mData.Order = "SortNo, ID"
        End If
        ' Init returns only mData.Init's result. LastRec and FirstRec run without their results
        ' being checked, and the cursor ends on the first record.
        Init = mData.Init()
        mData.LastRec()
        mData.FirstRec()
    End Function

    ''' <summary>
    ''' With no declared return type this returns Object. The caller's params go to the service
    ''' routine unchanged.
    ''' </summary>
    Public Function MoveRow(ByRef pParams As ISAFParams)
        MoveRow = SAFServFunctions.MoveRecord(pParams)
    End Function

    ''' <summary>
    ''' params is ByRef, so a Nothing argument is replaced by a new params object the caller can see
    ''' afterwards. pID is used only in that case and only when it is nonzero. For example,
    ''' Execute("X", Nothing, 5) creates params with ID/1 = 5, while passing your own params ignores
    ''' pID.
    ''' </summary>
    Private Function Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            If pID <> 0 Then
                SAFServFunctions.ParamsValue(params, "ID", "1") = pID
            End If
        End If
        ' Option Compare Text makes this match case-insensitive, so "moverow" also reaches MoveRow
        ' and does not go to mData.
        Select Case name
            Case "MoveRow"
                Execute = MoveRow(params)
            Case Else
                Execute = mData.Execute(name, params)
        End Select
    End Function

    ''' <summary>
    ''' Clears the field list and rebuilds it, and the order of the Add calls fixes the field order.
    ''' Called once, when SAFConnect first creates mData.
    ''' </summary>
    Private Sub InitFields()
        Dim mFields As ISAFFields
        Dim objNew As ISAFField

        mFields = mData.Fields
        mFields.Clear()

        ' ID is the primary key: read-only, with a sequential index. It is also the key every
        ' linked object field below looks up by.
        objNew = mFields.newField
        objNew.Name = "ID"
        objNew.FType = SAFDataType.SAFINTEGER
        objNew.Attributes(ISAFFieldAttributeEnum.SAFPRIMARYKEY) = True
        objNew.Attributes(ISAFFieldAttributeEnum.SAFREADONLY) = True
        objNew.IndexType = IndexTypeEnum.SAFSEQIDX
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "SYS_FLAGS"
        objNew.FType = SAFDataType.SAFLONG
        objNew.Attributes(ISAFFieldAttributeEnum.SAFREADONLY) = True
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "VALIDTO"
        objNew.FType = SAFDataType.SAFINTEGER
        objNew.Attributes(ISAFFieldAttributeEnum.SAFVISIBLE) = True
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "VALIDFROM"
        objNew.FType = SAFDataType.SAFINTEGER
        objNew.Attributes(ISAFFieldAttributeEnum.SAFVISIBLE) = True
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "SORTNO"
        objNew.FType = SAFDataType.SAFINTEGER
        objNew.Attributes(ISAFFieldAttributeEnum.SAFVISIBLE) = True
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "SAFINDEX"
        objNew.FType = SAFDataType.SAFSTRING
        objNew.Size = 127
        objNew.Attributes(ISAFFieldAttributeEnum.SAFNULLABLE) = True
        objNew.Attributes(ISAFFieldAttributeEnum.SAFVISIBLE) = True
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "PREVSORTNO"
        objNew.FType = SAFDataType.SAFINTEGER
        objNew.Attributes(ISAFFieldAttributeEnum.SAFVISIBLE) = True
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "INCLUDE"
        objNew.FType = SAFDataType.SAFBOOLEAN
        objNew.Attributes(ISAFFieldAttributeEnum.SAFVISIBLE) = True
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "EMPTYMODE"
        objNew.FType = SAFDataType.SAFSTRING
        objNew.Size = 127
        objNew.Attributes(ISAFFieldAttributeEnum.SAFNULLABLE) = True
        objNew.Attributes(ISAFFieldAttributeEnum.SAFVISIBLE) = True
        mFields.Add(objNew)

        ' The five foreign-key columns are read-only, hidden and carry a simple index each. They
        ' match the five I_FRDescriptionCol_* indexes reported by Attributes(SAFHELPATTRIBUTES),
        ' so a change to one should be made in both places.
        objNew = mFields.newField
        objNew.Name = "IDFRDESCRIPTION"
        objNew.FType = SAFDataType.SAFINTEGER
        objNew.Attributes(ISAFFieldAttributeEnum.SAFREADONLY) = True
        objNew.Attributes(ISAFFieldAttributeEnum.SAFINVISIBLE) = True
        objNew.IndexType = IndexTypeEnum.SAFSIMPLEIDX
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "IDFRTAXONOMYPERIOD"
        objNew.FType = SAFDataType.SAFINTEGER
        objNew.Attributes(ISAFFieldAttributeEnum.SAFREADONLY) = True
        objNew.Attributes(ISAFFieldAttributeEnum.SAFINVISIBLE) = True
        objNew.IndexType = IndexTypeEnum.SAFSIMPLEIDX
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "IDFRTAXONOMY"
        objNew.FType = SAFDataType.SAFINTEGER
        objNew.Attributes(ISAFFieldAttributeEnum.SAFREADONLY) = True
        objNew.Attributes(ISAFFieldAttributeEnum.SAFINVISIBLE) = True
        objNew.IndexType = IndexTypeEnum.SAFSIMPLEIDX
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "IDDIMENSION"
        objNew.FType = SAFDataType.SAFINTEGER
        objNew.Attributes(ISAFFieldAttributeEnum.SAFREADONLY) = True
        objNew.Attributes(ISAFFieldAttributeEnum.SAFINVISIBLE) = True
        objNew.IndexType = IndexTypeEnum.SAFSIMPLEIDX
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "IDHYPERCUBE"
        objNew.FType = SAFDataType.SAFINTEGER
        objNew.Attributes(ISAFFieldAttributeEnum.SAFREADONLY) = True
        objNew.Attributes(ISAFFieldAttributeEnum.SAFINVISIBLE) = True
        objNew.IndexType = IndexTypeEnum.SAFSIMPLEIDX
        mFields.Add(objNew)

        ' Each object field links to a parent object. Its LinkProperty pairs that object's ID with
        ' a local key column, and the pair fills the ID=<?> query. Here FRDESCRIPTION is found
        ' through IDFRDESCRIPTION.
        objNew = mFields.newField
        objNew.Name = "FRDESCRIPTION"
        objNew.FType = SAFDataType.SAFOBJECT
        objNew.LinkObject = "FRDESCRIPTION"
        objNew.LinkAttributes = LinkAttributeEnum.SAFLINKPARENT
        objNew.LinkQuery = "ID=<?>"
        objNew.LinkProperty.Name = "ID"
        objNew.LinkProperty.Value = "IDFRDESCRIPTION"
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "FRTAXONOMYPERIOD"
        objNew.FType = SAFDataType.SAFOBJECT
        objNew.LinkObject = "FRTAXONOMYPERIOD"
        objNew.LinkAttributes = LinkAttributeEnum.SAFLINKPARENT
        objNew.LinkQuery = "ID=<?>"
        objNew.LinkProperty.Name = "ID"
        objNew.LinkProperty.Value = "IDFRTAXONOMYPERIOD"
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "FRTAXONOMY"
        objNew.FType = SAFDataType.SAFOBJECT
        objNew.LinkObject = "FRTAXONOMY"
        objNew.LinkAttributes = LinkAttributeEnum.SAFLINKPARENT
        objNew.LinkQuery = "ID=<?>"
        objNew.LinkProperty.Name = "ID"
        objNew.LinkProperty.Value = "IDFRTAXONOMY"
        mFields.Add(objNew)

        ' DIMENSION and HYPERCUBE also link to FRTAXONOMY objects, like the FRTAXONOMY field. They
        ' differ only in the key column that supplies the ID: IDDIMENSION, IDHYPERCUBE or
        ' IDFRTAXONOMY.
        objNew = mFields.newField
        objNew.Name = "DIMENSION"
        objNew.FType = SAFDataType.SAFOBJECT
        objNew.LinkObject = "FRTAXONOMY"
        objNew.LinkAttributes = LinkAttributeEnum.SAFLINKPARENT
        objNew.LinkQuery = "ID=<?>"
        objNew.LinkProperty.Name = "ID"
        objNew.LinkProperty.Value = "IDDIMENSION"
        mFields.Add(objNew)

        objNew = mFields.newField
        objNew.Name = "HYPERCUBE"
        objNew.FType = SAFDataType.SAFOBJECT
        objNew.LinkObject = "FRTAXONOMY"
        objNew.LinkAttributes = LinkAttributeEnum.SAFLINKPARENT
        objNew.LinkQuery = "ID=<?>"
        objNew.LinkProperty.Name = "ID"
        objNew.LinkProperty.Value = "IDHYPERCUBE"
        mFields.Add(objNew)

        ' The base query reads every column of the table. It is set here rather than in Init, so a
        ' caller can still replace it through Query before calling Init.
        mData.Query = "SELECT * FROM FRDESCRIPTIONCOL"
    End Sub

    Private ReadOnly Property SAFType() As String Implements ISAFObject.SAFType
        Get
            SAFType = "FRDescriptionCol"
        End Get
    End Property

    ''' <summary>
    ''' This member and the record members that follow pass straight to mData and return its result
    ''' unchanged.
    ''' </summary>
    Private Function AddNew() As Boolean Implements ISAFObject.AddNew
        AddNew = mData.AddNew()
    End Function


    Private Function Update() As Boolean Implements ISAFObject.Update
        Update = mData.Update()
    End Function

    Private Function CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        CancelUpdate = mData.CancelUpdate
    End Function

    Private Function Delete() As Boolean Implements ISAFObject.Delete
        Delete = mData.Delete
    End Function

    Private Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
        Move = mData.Move(off, start)
    End Function

    Private Function FirstRec() As Boolean Implements ISAFObject.FirstRec
        FirstRec = mData.FirstRec
    End Function

    Private Function LastRec() As Boolean Implements ISAFObject.LastRec
        LastRec = mData.LastRec
    End Function

    Private Function PrevRec() As Boolean Implements ISAFObject.PrevRec
        PrevRec = mData.PrevRec
    End Function

    Private Function NextRec() As Boolean Implements ISAFObject.NextRec
        NextRec = mData.NextRec
    End Function

    Private ReadOnly Property Count() As Integer Implements ISAFObject.Count
        Get
            Count = mData.Count
        End Get
    End Property

    Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = 0) As Boolean Implements ISAFObject.Find
        Find = mData.Find(vFind, direction)
    End Function

    Private Function ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        ChangeStructure = mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
        Get
            LinkProperty = mData.LinkProperty
        End Get
    End Property

    Private Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    Private ReadOnly Property Fields() As ISAFFields Implements ISAFObject.Fields
        Get
            Fields = mData.Fields
        End Get
    End Property

    Private Property Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            Field = mData.Field(pIndex)
        End Get
        Set(ByVal value As Object)
            ' IsReference is also true for strings, so they are excluded here. Object values are
            ' assigned to the named field as given, even when the name contains a dot.
            If IsReference(value) AndAlso Not TypeOf value Is String Then
                mData.Field(pIndex) = value
            ElseIf InStr(1, pIndex, ".") > 0 Then
                ' Turns on object notation in mData before it reads the object field. The
                ' attribute is never switched back off here.
                mData.Attributes(ISAFObjectAttributeEnum.SAFUSEOBJECTNOTATION) = True
                Dim pos As Integer
                pos = InStr(1, pIndex, ".")
                Dim obj As ISAFObject
                obj = mData.Field(Left(pIndex, pos - 1))
                obj.Field(Mid(pIndex, pos + 1)) = value
            Else
                mData.Field(pIndex) = value
            End If
        End Set
    End Property

    Private Property Order() As String Implements ISAFObject.Order
        Get
            Order = mData.Order
        End Get
        Set(ByVal value As String)
            mData.Order = value
        End Set
    End Property

    Private Property Filter() As String Implements ISAFObject.Filter
        Get
            Filter = mData.Filter
        End Get
        Set(ByVal value As String)
            mData.Filter = value
        End Set
    End Property

    Private Property Query() As String Implements ISAFObject.Query
        Get
            Query = mData.Query
        End Get
        Set(ByVal value As String)
            mData.Query = value
        End Set
    End Property

    Private ReadOnly Property BOF() As Boolean Implements ISAFObject.BOF
        Get
            BOF = mData.BOF
        End Get
    End Property

    Private ReadOnly Property EOF() As Boolean Implements ISAFObject.EOF
        Get
            EOF = mData.EOF
        End Get
    End Property

    ''' <summary>
    ''' On failure the inner error text is copied so Attributes(SAFERRORDESCRIPTION) can return it
    ''' after the inner state changes. The EOF test leaves the result unchanged.
    ''' </summary>
    Private ReadOnly Property IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            IsValid = mData.IsValid
            If Not IsValid Then
                mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.SAFERRORDESCRIPTION)
                Exit Property
            End If
            If mData.EOF Then
                Exit Property
            End If
        End Get
    End Property

    Private Property Bookmark() As Object Implements ISAFObject.Bookmark
        Get
            Bookmark = mData.Bookmark
        End Get
        Set(ByVal value As Object)
            mData.Bookmark = value
        End Set
    End Property

    Private Property Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            Select Case index
                ' Builds a new params object on each call. It names ID as the clustered and
                ' primary key, plus one single-field index per foreign-key column.
                Case ISAFObjectAttributeEnum.SAFHELPATTRIBUTES
                    Dim params As ISAFParams
                    params = mSAFConnect.Parent.newISAFParams
                    SAFServFunctions.ParamsValue(params, "Clustered") = "ID"
                    SAFServFunctions.ParamsValue(params, "Primary") = "ID"
                    SAFServFunctions.ParamsValue(params, "I_FRDescriptionCol_IDFRDESCRIPTION", "Field_1") = "IDFRDESCRIPTION"
                    SAFServFunctions.ParamsValue(params, "I_FRDescriptionCol_IDFRTAXONOMYPERIOD", "Field_1") = "IDFRTAXONOMYPERIOD"
                    SAFServFunctions.ParamsValue(params, "I_FRDescriptionCol_IDFRTAXONOMY", "Field_1") = "IDFRTAXONOMY"
                    SAFServFunctions.ParamsValue(params, "I_FRDescriptionCol_IDDIMENSION", "Field_1") = "IDDIMENSION"
                    SAFServFunctions.ParamsValue(params, "I_FRDescriptionCol_IDHYPERCUBE", "Field_1") = "IDHYPERCUBE"
                    Attributes = params

                Case ISAFObjectAttributeEnum.SAFHELPRELATIONSHIPS
                    ' A single 1x3 row: the related object type, its column that refers to this
                    ' object, and a flag.
                    Dim pArray(0, 2)
                    pArray(0, 0) = "FRFormula"
                    pArray(0, 1) = "IDFRDESCRIPTIONCOL"
                    pArray(0, 2) = True
                    Attributes = pArray

                Case ISAFObjectAttributeEnum.SAFERRORDESCRIPTION
                    Attributes = mErrorDescription

                ' Both check attributes are always False for this object and are never asked of
                ' mData.
                Case ISAFObjectAttributeEnum.SAFPAGECHECK
                    Attributes = False

                Case ISAFObjectAttributeEnum.SAFSUBRECCHECK
                    Attributes = False
                Case Else
                    Attributes = mData.Attributes(index)
            End Select

        End Get
        Set(ByVal value As Object)
            ' Both branches make the same assignment, so every value, object or not, goes to
            ' mData.
            If IsReference(value) AndAlso Not TypeOf value Is String Then
                mData.Attributes(index) = value
            Else
                mData.Attributes(index) = value
            End If
        End Set
    End Property

    Private Property Tag() As Object Implements ISAFObject.Tag
        Get
            Tag = mData.Tag
        End Get
        Set(ByVal value As Object)
            mData.Tag = value
        End Set
    End Property

    Private Property SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            SAFConnect = mSAFConnect
        End Get
        Set(ByVal value As ISAFConnect)
            ' Only the first assignment creates mData and builds the schema. Later assignments
            ' replace mSAFConnect here but do not pass the new connection to mData or rebuild the
            ' fields.
            mSAFConnect = value
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                ' mData's parent becomes this wrapper, so the inner object points back to it and
                ' not to mParent.
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Parent only stores and returns mParent. It does not change mData, whose parent stays this
    ''' wrapper.
    ''' </summary>
    Private Property Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            Parent = mParent
        End Get
        Set(ByVal value As ISAFObject)
            mParent = value
        End Set
    End Property

End Class
