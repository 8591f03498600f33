' Presents the FRROLEREL table, which links role IDs to taxonomy IDs, as a COM-visible ISAFObject
' by wrapping an inner ISAFObject that the connection supplies. Nearly every interface member
' forwards straight to that inner object. Setting SAFConnect must come first: that is the only
' place the inner object is created and given its field layout and query, so other members fail
' until it runs. The Field setter, IsValid and Attributes hold the class's own logic: dotted field
' names are passed on to linked objects, error text is kept, and the index layout is described.
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions
Imports System.Runtime.InteropServices

''' <summary>
''' With ClassInterfaceType.None and ISAFObject as the default interface, COM clients reach the
''' object only through ISAFObject, and they create it by this ProgId.
''' </summary>
<ComVisible(True), ComDefaultInterface(GetType(ISAFObject)), ProgId("FRRoleRel_NET.FRRoleRel"), ClassInterface(ClassInterfaceType.None)> _
Public Class FRRoleRel
Implements ISAFObject

    ''' <summary>
    ''' Kept by the SAFConnect setter; Execute uses its Parent to build parameter sets, and so does
    ''' Attributes(SAFObjectClusterBy).
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Inner object that does the actual work; it is Nothing until SAFConnect is first assigned.
    ''' </summary>
    Private mData As ISAFObject
    Private mParent As ISAFObject
    ''' <summary>
    ''' Holds the last failure text copied in by IsValid, and is returned through
    ''' Attributes(SAFObjectErrorDescription).
    ''' </summary>
    Private mErrorDescription As String = ""

    ''' <summary>
    ''' When the caller passes no params, a fresh set is built, and it reaches the caller because
    ''' params is ByRef. A nonzero pID counts as True and is stored under "ID"/"1"; for example,
    ''' Execute("x", , 5) sends ID=5. When the caller supplies params, pID is ignored.
    ''' </summary>
    Private Function Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            If pID Then ParamsValue(params, "ID", "1") = pID
        End If
        Execute = mData.Execute(name, params)
    End Function

    ''' <summary>
    ''' Runs once, from the first SAFConnect assignment. It clears the inner field list and rebuilds
    ''' it, so the order of the Add calls is the field order.
    ''' </summary>
    Private Sub InitFields()
        Dim fs As ISAFFields, f As ISAFField
        fs = mData.Fields
        fs.Clear()
        f = fs.newField()
        With f
            ' ID is the only field with a unique index, and it matches the "Primary" and
            ' "Clustered" entries that Attributes reports.
            .Name = "ID"
            .FType = SAFINTEGER
            .Attributes(SAFFieldUpdatable) = True
            .Attributes(SAFFieldKey) = True
            .IndexType = Unique
        End With
        fs.Add(f)
        f = fs.newField()
        With f
            .Name = "SYS_FLAGS"
            .FType = SAFBYTE
            .Attributes(SAFFieldKey) = True
        End With
        fs.Add(f)
        f = fs.newField()
        With f
            ' SAFINDEX is calculated rather than stored from input, holds up to 127 characters,
            ' and is flagged for searching.
            .Name = "SAFINDEX"
            .FType = SAFSTRING
            .Size = 127
            .Attributes(SAFFieldCalculated) = True
            .Attributes(SAFFieldForSearch) = True
        End With
        fs.Add(f)
        f = fs.newField()
        With f
            .Name = "INCLUDE"
            .FType = SAFBOOLEAN
            .Attributes(SAFFieldForSearch) = True
        End With
        fs.Add(f)
        f = fs.newField()
        With f
            ' Both foreign-key fields are required and get non-unique indexes, which match the
            ' I_FRRoleRel_* entries in Attributes(SAFObjectClusterBy).
            .Name = "IDFRROLE"
            .FType = SAFINTEGER
            .Attributes(SAFFieldKey) = True
            .Attributes(SAFFieldRequired) = True
            .IndexType = NonUnique
        End With
        fs.Add(f)
        f = fs.newField()
        With f
            .Name = "IDFRTAXONOMY"
            .FType = SAFINTEGER
            .Attributes(SAFFieldKey) = True
            .Attributes(SAFFieldRequired) = True
             .IndexType = NonUnique
        End With
        fs.Add(f)
        f = fs.newField()
        With f
            ' A link field takes no data of its own. The link property pairs the linked object's
            ' ID with this record's IDFRROLE value, and the ID=<?> query with AUTOMATIC_QUERY is
            ' what the link uses.
            .Name = "FRROLE"
            .FType = SAFLINK
            .LinkObject = "FRROLE"
            .LinkAttributes = AUTOMATIC_QUERY
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRROLE"
            End With
        End With
        fs.Add(f)
        f = fs.newField()
        With f
            ' The same link pattern as FRROLE, this time keyed by IDFRTAXONOMY.
            .Name = "FRTAXONOMY"
            .FType = SAFLINK
            .LinkObject = "FRTAXONOMY"
            .LinkAttributes = AUTOMATIC_QUERY
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMY"
            End With
        End With
        fs.Add(f)
        ' The query is set after the fields are defined and reads the whole table; it can be
        ' replaced later through the Query property.
        mData.Query = "SELECT * FROM FRROLEREL"
    End Sub

#Region "ISAFObject Interface"

    Private ReadOnly Property SAFType() As String Implements ISAFObject.SAFType
        Get
            ' This fixed type name is the one the framework sees, whatever the ProgId says.
            SAFType = "FRRoleRel"
        End Get
    End Property

    Private Function Init() As Boolean Implements ISAFObject.Init
        Init = mData.Init()
    End Function

    Private Function AddNew() As Boolean Implements ISAFObject.AddNew
        AddNew = mData.AddNew()
    End Function

    Private Function Update() As Boolean Implements ISAFObject.Update
        Update = mData.Update()
    End Function

    Private Function CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        CancelUpdate = mData.CancelUpdate()
    End Function

    Private Function Delete() As Boolean Implements ISAFObject.Delete
        Delete = mData.Delete()
    End Function

    Private Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
        Move = mData.Move(off, start)
    End Function

    Private Function FirstRec() As Boolean Implements ISAFObject.FirstRec
        FirstRec = mData.FirstRec()
    End Function

    Private Function LastRec() As Boolean Implements ISAFObject.LastRec
        LastRec = mData.LastRec()
    End Function

    Private Function PrevRec() As Boolean Implements ISAFObject.PrevRec
        PrevRec = mData.PrevRec()
    End Function

    Private Function NextRec() As Boolean Implements ISAFObject.NextRec
        NextRec = mData.NextRec()
    End Function

    Private ReadOnly Property Count() As Integer Implements ISAFObject.Count
        Get
            Count = mData.Count
        End Get
    End Property

    ''' <summary>
    ''' Defaults are passed through unchanged, so a plain Requery() does a member query that is
    ''' neither deep nor local.
    ''' </summary>
    Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFDefaultDir) As Boolean Implements ISAFObject.Find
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
            ' Non-string object references use plain assignment, and a dotted name is not split in
            ' that case. Strings and value types go through let_Field or the linked-object path.
            If IsReference(value) AndAlso Not TypeOf value Is String Then
                mData.Field(pIndex) = value
            Else
                ' The name is split at its first dot only. For "FRROLE.NAME", InStr gives 7, Left
                ' gives "FRROLE" and Mid gives "NAME", and the value is set on the linked object.
                ' Any further dots stay in the part passed on. SAFObjectDirtyBranchAfterSet is
                ' switched on before that set.
                If InStr(1, pIndex, ".") > 0 Then
                    mData.let_Attributes(SAFObjectDirtyBranchAfterSet, True)
                    Dim p As Integer, fobj As ISAFObject
                    p = InStr(1, pIndex, ".")
                    fobj = mData.Field(Left(pIndex, p - 1))
                    fobj.Field(Mid(pIndex, p + 1)) = value
                Else
                    mData.let_Field(pIndex, value)
                End If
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

    Private ReadOnly Property IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            ' On failure, the inner error text is copied so callers can read it through
            ' Attributes. On success the stored text is left alone, so it keeps the last failure
            ' message. Both EOF branches return the inner result of True.
            Dim r As Boolean
            r = mData.IsValid
            If Not r Then
                mErrorDescription = mData.Attributes(SAFObjectErrorDescription)
                IsValid = False
            Else
                If mData.EOF Then
                    IsValid = True
                Else
                    IsValid = r
                End If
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
            ' Only these four indexes are answered here; any other index is read from the inner
            ' object.
            Select Case index
                Case SAFObjectClusterBy
                    Dim params As ISAFParams
                    ' Describes the physical layout: clustered and primary key on ID, plus two
                    ' single-field secondary indexes named I_FRRoleRel_IDFRROLE and
                    ' I_FRRoleRel_IDFRTAXONOMY.
                    params = mSAFConnect.Parent.newISAFParams()

                    ParamsValue(params, "Clustered") = "ID"
                    ParamsValue(params, "Primary") = "ID"

                    ParamsValue(params, "I_FRRoleRel_IDFRROLE", "Field_1") = "IDFRROLE"
                    ParamsValue(params, "I_FRRoleRel_IDFRTAXONOMY", "Field_1") = "IDFRTAXONOMY"

                    Attributes = params

                Case SAFObjectErrorDescription
                    Attributes = mErrorDescription
                ' SAFExportable and SAFEditRestricted always read False here, whatever the inner
                ' object holds.
                Case SAFExportable
                    Attributes = False
                Case SAFEditRestricted
                    Attributes = False
                Case Else
                    Attributes = mData.Attributes(index)
            End Select
        End Get
        Set(ByVal value As Object)
            ' Same split as the Field setter: object references are assigned directly, and strings
            ' or value types go through let_Attributes.
            If IsReference(value) AndAlso Not TypeOf value Is String Then
                mData.Attributes(index) = value
            Else
                mData.let_Attributes(index, value)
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
            ' Only the first assignment builds the inner object. It makes this wrapper the inner
            ' object's Parent, hands it the connection, and defines the fields. A later assignment
            ' replaces only mSAFConnect, and the inner object keeps the connection it was first
            ' given.
            mSAFConnect = value
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property

    Private Property Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            Parent = mParent
        End Get
        Set(ByVal value As ISAFObject)
            ' Stored here only and not passed on to mData, whose Parent is always this wrapper.
            mParent = value
        End Set
    End Property

#End Region

End Class
