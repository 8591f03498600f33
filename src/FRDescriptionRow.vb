' Exposes a COM-visible FRDescriptionRow record set that implements ISAFObject by forwarding
' almost every member to an inner ISAFObject, mData, which it obtains from the connection.
' SAFConnect must be assigned first: that first assignment creates mData, makes this wrapper its
' parent and builds the FRDESCRIPTIONROW field layout in InitFields. Init, Execute and Attributes
' all rely on mData or mSAFConnect being set. The class adds its own behaviour in a few places: a
' default sort order, an Execute hook that routes "MoveRow" to a shared helper, dotted-path writes
' in Field, and fixed answers for several Attributes, including custom row moves that go through
' MoveRow.
Option Compare Text
Option Explicit On

Imports System.Runtime.InteropServices

Imports Mellaria.SAF.SAFTypeLibNET

<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.None), _
 ProgId("FRDescriptionRow_NET.FRDescriptionRow"), _
 ComDefaultInterface(GetType(ISAFObject))> _
Public Class FRDescriptionRow
    Implements ISAFObject

    ''' <summary>
    ''' Connection passed in through the SAFConnect setter; its Parent supplies the new parameter
    ''' objects used by Execute and Attributes.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Inner generic object that holds the records, cursor, fields and query; nearly every
    ''' ISAFObject member here forwards to it.
    ''' </summary>
    Private mData As ISAFObject
    ''' <summary>
    ''' Parent set by the owner through the Parent property; this class only stores it and never
    ''' reads it itself.
    ''' </summary>
    Private mParent As ISAFObject
    ''' <summary>
    ''' Validation text copied from mData when IsValid fails; Attributes(ValidErrorDescription)
    ''' returns it.
    ''' </summary>
    Private mErrorDescription As String = ""

    ''' <summary>
    ''' Falls back to sorting by "SortNo, ID" only when no order was set before Init, so an order
    ''' chosen by the caller is kept. The result of mData.Init is returned. The cursor is then moved
    ''' to the last record and back to the first, and the Boolean results of both moves are ignored.
    ''' </summary>
    Private Function Init() As Boolean Implements SAFTypeLibNET.ISAFObject.Init
        If mData.Order = "" Then
            mData.Order = "SortNo, ID"
        End If

        Init = mData.Init()

        mData.LastRec()
        mData.FirstRec()
    End Function
    'METHOD
    Public Function MoveRow(ByRef pParams As SAFParamsTypeLib.ISAFParams)
        ' Hands the parameter bag to the shared MoveRecord service and returns its result untyped.
        ' Within this class it is reached from Execute("MoveRow") and from the
        ' MoveNextCustomEnable and MovePrevCustomEnable attributes.
        MoveRow = ServFunctions.SAFServFunctions.MoveRecord(pParams)
    End Function
    ''' <summary>
    ''' Builds a parameter bag only when the caller passes none. In that case a nonzero pID is
    ''' stored as "ID" at index 1, so Execute("MoveRow", Nothing, 42) sends a new bag with ID=42.
    ''' When params is supplied, pID is ignored. Because params is ByRef, a bag created here is
    ''' returned to the caller.
    ''' </summary>
    Private Function Execute(ByVal name As String, Optional ByRef params As SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements SAFTypeLibNET.ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            If pID Then
                ServFunctions.SAFServFunctions.ParamsValue(params, "ID", 1) = pID
            End If
        End If

        ' Option Compare Text makes this match case-insensitive, so "moverow" also reaches
        ' MoveRow. Every other command name goes unchanged to mData.Execute.
        Select Case name
            Case "MoveRow" : Return MoveRow(params)
            Case Else : Return mData.Execute(name, params)
        End Select
    End Function
    ''' <summary>
    ''' Rebuilds mData's field list from empty and sets its base query. The SAFConnect setter calls
    ''' it once, when mData is created. Field order here is the order of the field list.
    ''' </summary>
    Private Sub InitFields()
        Dim lField As ISAFField

        With mData.Fields
            .Clear()

            ' ID is the key. It is auto-incrementing and has a non-repeating index, so no two rows
            ' can share it.
            lField = .newField
            With lField
                .Name = "ID"
                .FType = SAFDataType.AutoIncrement
                .Attributes(ISAFFieldAttributeEnum.Key) = True
                .Attributes(ISAFFieldAttributeEnum.CreationFlag) = True
                .IndexType = IndexTypeEnum.indNonRepeated
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "SYS_FLAGS"
                .FType = SAFDataType.Integer
                .Attributes(ISAFFieldAttributeEnum.CreationFlag) = True
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "VALIDTO"
                .FType = SAFDataType.AutoIncrement
                .Attributes(ISAFFieldAttributeEnum.SysAdminPrivilege) = True
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "VALIDFROM"
                .FType = SAFDataType.AutoIncrement
                .Attributes(ISAFFieldAttributeEnum.SysAdminPrivilege) = True
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "SORTNO"
                .FType = SAFDataType.AutoIncrement
                .Attributes(ISAFFieldAttributeEnum.SysAdminPrivilege) = True
            End With
            .Add(lField)
            ' SAFINDEX and EMPTYMODE are both 127-character text columns marked UniqueValue and
            ' limited to system administrators.
            lField = .newField
            With lField
                .Name = "SAFINDEX"
                .FType = SAFDataType.Text
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.UniqueValue) = True
                .Attributes(ISAFFieldAttributeEnum.SysAdminPrivilege) = True
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "INCLUDE"
                .FType = SAFDataType.Boolean
                .Attributes(ISAFFieldAttributeEnum.SysAdminPrivilege) = True
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "EMPTYMODE"
                .FType = SAFDataType.Text
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.UniqueValue) = True
                .Attributes(ISAFFieldAttributeEnum.SysAdminPrivilege) = True
            End With
            .Add(lField)
            ' The five ID* reference columns are flagged CreationFlag and WriteOnce. All except
            ' IDFRDESCRIPTION get a repeating index; these are the same four columns listed with
            ' IDFRDESCRIPTION in the ClusteredIndex attribute.
            lField = .newField
            With lField
                .Name = "IDFRDESCRIPTION"
                .FType = SAFDataType.AutoIncrement
                .Attributes(ISAFFieldAttributeEnum.CreationFlag) = True
                .Attributes(ISAFFieldAttributeEnum.WriteOnce) = True
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "IDFRTAXONOMYPERIOD"
                .FType = SAFDataType.AutoIncrement
                .Attributes(ISAFFieldAttributeEnum.CreationFlag) = True
                .Attributes(ISAFFieldAttributeEnum.WriteOnce) = True
                .IndexType = IndexTypeEnum.indRepeated
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "IDFRTAXONOMY"
                .FType = SAFDataType.AutoIncrement
                .Attributes(ISAFFieldAttributeEnum.CreationFlag) = True
                .Attributes(ISAFFieldAttributeEnum.WriteOnce) = True
                .IndexType = IndexTypeEnum.indRepeated
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "IDDIMENSION"
                .FType = SAFDataType.AutoIncrement
                .Attributes(ISAFFieldAttributeEnum.CreationFlag) = True
                .Attributes(ISAFFieldAttributeEnum.WriteOnce) = True
                .IndexType = IndexTypeEnum.indRepeated
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "IDHYPERCUBE"
                .FType = SAFDataType.AutoIncrement
                .Attributes(ISAFFieldAttributeEnum.CreationFlag) = True
                .Attributes(ISAFFieldAttributeEnum.WriteOnce) = True
                .IndexType = IndexTypeEnum.indRepeated
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "IDALLOCATION"
                .FType = SAFDataType.AutoIncrement
                .Attributes(ISAFFieldAttributeEnum.CreationFlag) = True
                .Attributes(ISAFFieldAttributeEnum.WriteOnce) = True
                .IndexType = IndexTypeEnum.indRepeated
            End With
            .Add(lField)
            ' Each Object field loads a row of its LinkObject through the query "ID=<?>".
            ' LinkProperty names the target's ID and the local column that supplies its value;
            ' here FRDESCRIPTION rows are looked up by IDFRDESCRIPTION.
            lField = .newField
            With lField
                .Name = "FRDESCRIPTION"
                .FType = SAFDataType.Object
                .LinkObject = "FRDESCRIPTION"
                .LinkAttributes = LinkAttributeEnum.RefDst Or LinkAttributeEnum.UserDefinedQry
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRDESCRIPTION"
                End With
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "FRTAXONOMYPERIOD"
                .FType = SAFDataType.Object
                .LinkObject = "FRTAXONOMYPERIOD"
                .LinkAttributes = LinkAttributeEnum.RefDst Or LinkAttributeEnum.UserDefinedQry
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRTAXONOMYPERIOD"
                End With
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "FRTAXONOMY"
                .FType = SAFDataType.Object
                .LinkObject = "FRTAXONOMY"
                .LinkAttributes = LinkAttributeEnum.RefDst Or LinkAttributeEnum.UserDefinedQry
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRTAXONOMY"
                End With
            End With
            .Add(lField)
            ' DIMENSION, HYPERCUBE and ALLOCATION all set LinkObject to FRTAXONOMY, just like the
            ' FRTAXONOMY field. Each one is matched through its own ID column.
            lField = .newField
            With lField
                .Name = "DIMENSION"
                .FType = SAFDataType.Object
                .LinkObject = "FRTAXONOMY"
                .LinkAttributes = LinkAttributeEnum.RefDst Or LinkAttributeEnum.UserDefinedQry
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDDIMENSION"
                End With
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "HYPERCUBE"
                .FType = SAFDataType.Object
                .LinkObject = "FRTAXONOMY"
                .LinkAttributes = LinkAttributeEnum.RefDst Or LinkAttributeEnum.UserDefinedQry
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDHYPERCUBE"
                End With
            End With
            .Add(lField)
            lField = .newField
            With lField
                .Name = "ALLOCATION"
                .FType = SAFDataType.Object
                .LinkObject = "FRTAXONOMY"
                .LinkAttributes = LinkAttributeEnum.RefDst Or LinkAttributeEnum.UserDefinedQry
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDALLOCATION"
                End With
            End With
            .Add(lField)
        End With

        ' Base query over the whole table. Init later applies the order on top of it.
        mData.Query = "SELECT * FROM FRDESCRIPTIONROW"
    End Sub

#Region " ISAFObject Implementation "

    ''' <summary>
    ''' Type name this object reports to the framework.
    ''' </summary>
    Private ReadOnly Property SAFType() As String Implements ISAFObject.SAFType
        Get
            Return "FRDescriptionRow"
        End Get
    End Property

    ''' <summary>
    ''' The editing and navigation members below pass straight through to mData and return its
    ''' result unchanged.
    ''' </summary>
    Private Function AddNew() As Boolean Implements ISAFObject.AddNew
        Return mData.AddNew()
    End Function

    Private Function Update() As Boolean Implements ISAFObject.Update
        Return mData.Update()
    End Function

    Private Function CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        Return mData.CancelUpdate()
    End Function

    Private Function Delete() As Boolean Implements ISAFObject.Delete
        Return mData.Delete()
    End Function

    Private Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
        Return mData.Move(off, start)
    End Function

    Private Function FirstRec() As Boolean Implements ISAFObject.FirstRec
        Return mData.FirstRec
    End Function

    Private Function LastRec() As Boolean Implements ISAFObject.LastRec
        Return mData.LastRec
    End Function

    Private Function PrevRec() As Boolean Implements ISAFObject.PrevRec
        Return mData.PrevRec
    End Function

    Private Function NextRec() As Boolean Implements ISAFObject.NextRec
        Return mData.NextRec
    End Function

    Private ReadOnly Property Count() As Integer Implements ISAFObject.Count
        Get
            Return mData.Count
        End Get
    End Property

    ''' <summary>
    ''' The three query flags pass through with their defaults, so a bare Requery() asks mData for a
    ''' member query that is not deep and not local.
    ''' </summary>
    Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        Return mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.FindDirectionFirst) As Boolean Implements ISAFObject.Find
        Return mData.Find(vFind, direction)
    End Function

    Private Function ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        Return mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
        Get
            Return mData.LinkProperty
        End Get
    End Property

    Private Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        Return mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    Private ReadOnly Property Fields() As ISAFFields Implements ISAFObject.Fields
        Get
            Return mData.Fields
        End Get
    End Property

    ''' <summary>
    ''' Reads go directly to mData. For writes, object references other than strings use the
    ''' property Set path, while scalars and strings use let_Field.
    ''' </summary>
    Private Property Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            Return mData.Field(pIndex)
        End Get
        Set(ByVal value As Object)
            If IsReference(value) AndAlso Not (TypeOf value Is String) Then
                mData.Field(pIndex) = value
            Else
                ' A dotted name writes into a linked object. For "FRTAXONOMY.NAME", lPoint is 11,
                ' so Left gives "FRTAXONOMY", which is read from mData, and Mid gives "NAME",
                ' which is assigned on that object. Only the first dot is split; the remainder
                ' goes to the linked object's own Field. The prefix must name a field that returns
                ' an ISAFObject. Dotted names carrying object values skip this branch.
                If InStr(1, pIndex, ".") > 0 Then
                    ' Turns on field-path access on mData before the linked object is read. The
                    ' flag stays on afterwards.
                    mData.let_Attributes(ISAFObjectAttributeEnum.FieldPathAccessEnable, True)

                    Dim lPoint As Integer = InStr(1, pIndex, ".")

                    Dim lObject As ISAFObject = mData.Field(Left(pIndex, lPoint - 1))

                    lObject.Field(Mid(pIndex, lPoint + 1)) = value
                Else
                    mData.let_Field(pIndex, value)
                End If
            End If
        End Set
    End Property

    Private Property Order() As String Implements ISAFObject.Order
        Get
            Return mData.Order
        End Get
        Set(ByVal value As String)
            mData.Order = value
        End Set
    End Property

    Private Property Filter() As String Implements ISAFObject.Filter
        Get
            Return mData.Filter
        End Get
        Set(ByVal value As String)
            mData.Filter = value
        End Set
    End Property

    Private Property Query() As String Implements ISAFObject.Query
        Get
            Return mData.Query
        End Get
        Set(ByVal value As String)
            mData.Query = value
        End Set
    End Property

    Private ReadOnly Property BOF() As Boolean Implements ISAFObject.BOF
        Get
            Return mData.BOF
        End Get
    End Property

    Private ReadOnly Property EOF() As Boolean Implements ISAFObject.EOF
        Get
            Return mData.EOF
        End Get
    End Property

    ''' <summary>
    ''' Returns mData's verdict. On failure it first stores mData's error text, so
    ''' Attributes(ValidErrorDescription) can report it. On success the result is True whether or
    ''' not the cursor is at EOF. A later success does not clear the stored text.
    ''' </summary>
    Private ReadOnly Property IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            IsValid = mData.IsValid
            If Not IsValid Then
                mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.ValidErrorDescription)
                Exit Property
            End If
            If mData.EOF Then
                Return True
            End If
        End Get
    End Property

    Private Property Bookmark() As Object Implements ISAFObject.Bookmark
        Get
            Return mData.Bookmark
        End Get
        Set(ByVal value As Object)
            mData.Bookmark = value
        End Set
    End Property

    ''' <summary>
    ''' Gives fixed answers for index layout, child relations, locking and custom moves, and passes
    ''' every other attribute to mData.
    ''' </summary>
    Private Property Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            Select Case index
                ' Builds a new parameter bag on each read. IDFRDescription is the clustered index
                ' and ID is the primary key, and each named index lists its single column under
                ' "Field_1".
                Case ISAFObjectAttributeEnum.ClusteredIndex
                    Dim lParams As SAFParamsTypeLib.ISAFParams
                    lParams = mSAFConnect.Parent.newISAFParams
                    With lParams
                        ServFunctions.SAFServFunctions.ParamsValue(lParams, "Clustered") = "IDFRDescription"
                        ServFunctions.SAFServFunctions.ParamsValue(lParams, "Primary") = "ID"
                        ServFunctions.SAFServFunctions.ParamsValue(lParams, "I_FRDescriptionRow_IDFRTAXONOMYPERIOD", "Field_1") = "IDFRTAXONOMYPERIOD"
                        ServFunctions.SAFServFunctions.ParamsValue(lParams, "I_FRDescriptionRow_IDFRTAXONOMY", "Field_1") = "IDFRTAXONOMY"
                        ServFunctions.SAFServFunctions.ParamsValue(lParams, "I_FRDescriptionRow_IDDIMENSION", "Field_1") = "IDDIMENSION"
                        ServFunctions.SAFServFunctions.ParamsValue(lParams, "I_FRDescriptionRow_IDHYPERCUBE", "Field_1") = "IDHYPERCUBE"
                        ServFunctions.SAFServFunctions.ParamsValue(lParams, "I_FRDescriptionRow_IDALLOCATION", "Field_1") = "IDALLOCATION"
                    End With
                    Return lParams
                ' One-row, three-column array: the related object name, its column that refers
                ' back to this row, and a True flag.
                Case ISAFObjectAttributeEnum.FieldListOToM
                    Dim lResult(0, 2)
                    lResult(0, 0) = "FRFormula"
                    lResult(0, 1) = "IDFRDESCRIPTIONROW"
                    lResult(0, 2) = True
                    Return lResult
                Case ISAFObjectAttributeEnum.ValidErrorDescription
                    Return mErrorDescription
                ' This object never reports itself as locked or frozen, whatever mData holds.
                Case ISAFObjectAttributeEnum.ObjectLocked
                    Return False
                Case ISAFObjectAttributeEnum.ObjectFreeze
                    Return False
                ' Reading either attribute performs a move. mData and the requested direction enum
                ' are packed into a bag as "OB" and "Direction", and MoveRow's result is returned.
                ' MoveCustomEnable returns True.
                Case ISAFObjectAttributeEnum.MoveNextCustomEnable, ISAFObjectAttributeEnum.MovePrevCustomEnable
                    Dim lParams As SAFParamsTypeLib.ISAFParams = mSAFConnect.Parent.newISAFParams()

                    ServFunctions.SAFServFunctions.ParamsValue(lParams, "OB") = mData
                    ServFunctions.SAFServFunctions.ParamsValue(lParams, "Direction") = index

                    Return MoveRow(lParams)
                Case ISAFObjectAttributeEnum.MoveCustomEnable
                    Return True
                Case Else
                    Return mData.Attributes(index)
            End Select
        End Get
        Set(ByVal value As Object)
            ' Uses the same reference-versus-value split as the Field setter: object references go
            ' through the Set path, and everything else, strings included, goes through
            ' let_Attributes.
            If IsReference(value) AndAlso Not (TypeOf value Is String) Then
                mData.Attributes(index) = value
            Else
                mData.let_Attributes(index, value)
            End If
        End Set
    End Property

    Private Property Tag() As Object Implements ISAFObject.Tag
        Get
            Return mData.Tag
        End Get
        Set(ByVal value As Object)
            mData.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Only the first assignment creates mData. It sets mData's Parent to this wrapper, gives it
    ''' the same connection and builds the fields. Later assignments replace only mSAFConnect, and
    ''' mData keeps the connection it was given first. The first value must not be Nothing, because
    ''' GetISAFObjectImpl is called on it.
    ''' </summary>
    Private Property SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            Return mSAFConnect
        End Get
        Set(ByVal value As ISAFConnect)
            mSAFConnect = value

            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the owner reference only. It is separate from mData.Parent, which the SAFConnect
    ''' setter points at this wrapper.
    ''' </summary>
    Private Property Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            Return mParent
        End Get
        Set(ByVal value As ISAFObject)
            mParent = value
        End Set
    End Property

#End Region

End Class
