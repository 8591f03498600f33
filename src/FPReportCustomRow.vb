' Exposes one row type to COM as an ISAFObject, passing nearly every member straight to an inner
' ISAFObject held in mData. Setting SAFConnect is the required first call: the first time it runs
' it gets mData from the connection, makes this wrapper mData's parent and builds the field schema
' and default query through InitFields. Until then every member that touches mData fails. The
' wrapper adds its own logic in a few places: the Attributes getter answers four attributes
' itself, IsValid caches the inner error text that getter returns, and the Field setter routes
' dotted names into linked objects.
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' ProgId sets the name COM clients create the class by. ClassInterfaceType.None stops .NET from
''' generating a class interface, so COM clients reach the object only through ISAFObject, the
''' declared default interface.
''' </summary>
<System.Runtime.InteropServices.ProgId("FPReportCustomRow_NET.FPReportCustomRow")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(ISAFObject))> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class FPReportCustomRow
    Implements ISAFObject

    'VARIABLES

    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Holds the inner object that does the real work. It stays Nothing until SAFConnect is first
    ''' set, and every delegating member below dereferences it without a check.
    ''' </summary>
    Private mData As ISAFObject
    ''' <summary>
    ''' Only stored and returned by the Parent property. It is never passed to mData, whose own
    ''' Parent is set to this wrapper instead.
    ''' </summary>
    Private mParent As ISAFObject
    ''' <summary>
    ''' Written only by IsValid when mData reports itself invalid, and read only by the Attributes
    ''' getter for SAFErrorDescription. Nothing in this class ever clears it.
    ''' </summary>
    Private mErrorDescription As String = ""

    ''' <summary>
    ''' Execute is declared Private but still reachable through ISAFObject.Execute. When the caller
    ''' gives no params, it builds a new set from the connection's parent. A nonzero pID is then
    ''' stored under the path {"ID","1"}; for example, Execute("X", Nothing, 42) sends a new params
    ''' holding 42 there. When the caller does supply params, pID is ignored.
    ''' </summary>
    Private Function Execute(ByVal name As String, _
                         Optional ByRef params As ISAFParams = Nothing, _
                         Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
        ' params is ByRef, so a params object created here is handed back to the caller after the
        ' call.
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams()
            If pID <> 0 Then
                params.set_ParamsValue(New String() {"ID", "1"}, pID)
            End If
        End If
        ' The name is not interpreted here; mData decides what each command does and what it
        ' returns.
        Execute = mData.Execute(name, params)
    End Function

    'PRIVATE METHODS
    Private Sub InitFields()
        ' Rebuilds mData's field list and sets its default query. It reads mData.Fields, so it can
        ' run only after the SAFConnect setter has created mData, which is the only place it is
        ' called from.
        Dim NewField As ISAFField
        With mData.Fields
            ' Clearing first means the fields added below form the whole schema, whatever mData
            ' held before.
            .Clear()

            'ID
            NewField = .newField
            With NewField
                .Name = "ID"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                ' This ID is the primary key. It must stay in step with the "Clustered" and
                ' "Primary" entries that the Attributes getter reports under SAFClusterFields.
                .IndexType = IndexTypeEnum.SAFIndexPrimary
            End With
            .Add(NewField)

            'SYS_FLAGS
            NewField = .newField
            With NewField
                .Name = "SYS_FLAGS"
                .FType = SAFDataType.SAFInteger
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
            End With
            .Add(NewField)

            'EXTRASNUMS
            NewField = .newField
            With NewField
                .Name = "EXTRASNUMS"
                .FType = SAFDataType.SAFString
                ' Every string column in this schema, EXTRASNUMS and each COLnNAME, uses this same
                ' size of 127.
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFreeValue) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL9VALUE
            NewField = .newField
            ' The column pairs are added in the order 9 down to 1, then 11 and 10. Each pair is a
            ' currency VALUE field and a 127-character NAME field, both flagged to paint in
            ' details. Only the NAME fields also allow free values.
            With NewField
                .Name = "COL9VALUE"
                .FType = SAFDataType.SAFCurrency
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL9NAME
            NewField = .newField
            With NewField
                .Name = "COL9NAME"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFreeValue) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL8VALUE
            NewField = .newField
            With NewField
                .Name = "COL8VALUE"
                .FType = SAFDataType.SAFCurrency
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL8NAME
            NewField = .newField
            With NewField
                .Name = "COL8NAME"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFreeValue) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL7VALUE
            NewField = .newField
            With NewField
                .Name = "COL7VALUE"
                .FType = SAFDataType.SAFCurrency
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL7NAME
            NewField = .newField
            With NewField
                .Name = "COL7NAME"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFreeValue) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL6VALUE
            NewField = .newField
            With NewField
                .Name = "COL6VALUE"
                .FType = SAFDataType.SAFCurrency
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL6NAME
            NewField = .newField
            With NewField
                .Name = "COL6NAME"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFreeValue) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL5VALUE
            NewField = .newField
            With NewField
                .Name = "COL5VALUE"
                .FType = SAFDataType.SAFCurrency
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL5NAME
            NewField = .newField
            With NewField
                .Name = "COL5NAME"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFreeValue) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL4VALUE
            NewField = .newField
            With NewField
                .Name = "COL4VALUE"
                .FType = SAFDataType.SAFCurrency
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL4NAME
            NewField = .newField
            With NewField
                .Name = "COL4NAME"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFreeValue) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL3VALUE
            NewField = .newField
            With NewField
                .Name = "COL3VALUE"
                .FType = SAFDataType.SAFCurrency
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL3NAME
            NewField = .newField
            With NewField
                .Name = "COL3NAME"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFreeValue) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL2VALUE
            NewField = .newField
            With NewField
                .Name = "COL2VALUE"
                .FType = SAFDataType.SAFCurrency
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL2NAME
            NewField = .newField
            With NewField
                .Name = "COL2NAME"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFreeValue) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL1VALUE
            NewField = .newField
            With NewField
                .Name = "COL1VALUE"
                .FType = SAFDataType.SAFCurrency
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL1NAME
            NewField = .newField
            With NewField
                .Name = "COL1NAME"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFreeValue) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL11VALUE
            NewField = .newField
            ' Columns 11 and 10 come after column 1, so their place in the list does not follow
            ' their numbers.
            With NewField
                .Name = "COL11VALUE"
                .FType = SAFDataType.SAFCurrency
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL11NAME
            NewField = .newField
            With NewField
                .Name = "COL11NAME"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFreeValue) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL10VALUE
            NewField = .newField
            With NewField
                .Name = "COL10VALUE"
                .FType = SAFDataType.SAFCurrency
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'COL10NAME
            NewField = .newField
            With NewField
                .Name = "COL10NAME"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFreeValue) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPaintInDetails) = True
            End With
            .Add(NewField)

            'IDFPREPORTROW
            NewField = .newField
            With NewField
                ' This key has a secondary index, and the Attributes getter reports a matching
                ' I_FPReportCustomRow_IDFPREPORTROW entry. The FPREPORTROW object field further
                ' down resolves this key.
                .Name = "IDFPREPORTROW"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPrintInEventsWindow) = True
                .IndexType = IndexTypeEnum.SAFIndexSecondary
            End With
            .Add(NewField)

            'IDFQDESCCUSTOMROW
            NewField = .newField
            With NewField
                ' This key also has a secondary index, matched by the
                ' I_FPReportCustomRow_IDFQDESCCUSTOMROW entry in the Attributes getter. The
                ' FQDESCCUSTOMROW object field resolves it.
                .Name = "IDFQDESCCUSTOMROW"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPrintInEventsWindow) = True
                .IndexType = IndexTypeEnum.SAFIndexSecondary
            End With
            .Add(NewField)

            'IDFRTAXONOMYTYPE1
            NewField = .newField
            With NewField
                ' The eleven numbered taxonomy keys and the unnumbered one after them are longs
                ' with no index. Each is paired with an object field of the same name minus the
                ' "ID" prefix, and that field loads an FRTAXONOMYTYPE row.
                .Name = "IDFRTAXONOMYTYPE1"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPrintInEventsWindow) = True
            End With
            .Add(NewField)

            'IDFRTAXONOMYTYPE2
            NewField = .newField
            With NewField
                .Name = "IDFRTAXONOMYTYPE2"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPrintInEventsWindow) = True
            End With
            .Add(NewField)

            'IDFRTAXONOMYTYPE3
            NewField = .newField
            With NewField
                .Name = "IDFRTAXONOMYTYPE3"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPrintInEventsWindow) = True
            End With
            .Add(NewField)

            'IDFRTAXONOMYTYPE4
            NewField = .newField
            With NewField
                .Name = "IDFRTAXONOMYTYPE4"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPrintInEventsWindow) = True
            End With
            .Add(NewField)

            'IDFRTAXONOMYTYPE5
            NewField = .newField
            With NewField
                .Name = "IDFRTAXONOMYTYPE5"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPrintInEventsWindow) = True
            End With
            .Add(NewField)

            'IDFRTAXONOMYTYPE6
            NewField = .newField
            With NewField
                .Name = "IDFRTAXONOMYTYPE6"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPrintInEventsWindow) = True
            End With
            .Add(NewField)

            'IDFRTAXONOMYTYPE7
            NewField = .newField
            With NewField
                .Name = "IDFRTAXONOMYTYPE7"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPrintInEventsWindow) = True
            End With
            .Add(NewField)

            'IDFRTAXONOMYTYPE8
            NewField = .newField
            With NewField
                .Name = "IDFRTAXONOMYTYPE8"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPrintInEventsWindow) = True
            End With
            .Add(NewField)

            'IDFRTAXONOMYTYPE9
            NewField = .newField
            With NewField
                .Name = "IDFRTAXONOMYTYPE9"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPrintInEventsWindow) = True
            End With
            .Add(NewField)

            'IDFRTAXONOMYTYPE10
            NewField = .newField
            With NewField
                .Name = "IDFRTAXONOMYTYPE10"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPrintInEventsWindow) = True
            End With
            .Add(NewField)

            'IDFRTAXONOMYTYPE11
            NewField = .newField
            With NewField
                .Name = "IDFRTAXONOMYTYPE11"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPrintInEventsWindow) = True
            End With
            .Add(NewField)

            'IDFRTAXONOMYTYPE
            NewField = .newField
            With NewField
                ' This unnumbered key is a twelfth, separate field, not an alias of any numbered
                ' one. Its own link field is FRTAXONOMYTYPE.
                .Name = "IDFRTAXONOMYTYPE"
                .FType = SAFDataType.SAFLong
                .Attributes(ISAFFieldAttributeEnum.SAFCalculated) = True
                .Attributes(ISAFFieldAttributeEnum.SAFPrintInEventsWindow) = True
            End With
            .Add(NewField)

            'FPReportRow
            NewField = .newField
            With NewField
                ' An object field stores no column of its own. LinkObject names the type to load,
                ' and LinkProperty pairs that type's ID with this row's IDFPREPORTROW column,
                ' which is the value that goes into the LinkQuery "ID=<?>".
                .Name = "FPREPORTROW"
                .FType = SAFDataType.SAFObject
                .LinkObject = "FPREPORTROW"
                .LinkAttributes = LinkAttributeEnum.SAFDeleteNull
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFPREPORTROW"
                End With
            End With
            .Add(NewField)

            'FQDescCustomRow
            NewField = .newField
            With NewField
                .Name = "FQDESCCUSTOMROW"
                .FType = SAFDataType.SAFObject
                .LinkObject = "FQDESCCUSTOMROW"
                .LinkAttributes = LinkAttributeEnum.SAFDeleteNull
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFQDESCCUSTOMROW"
                End With
            End With
            .Add(NewField)

            'FRTAXONOMYTYPE1
            NewField = .newField
            With NewField
                .Name = "FRTAXONOMYTYPE1"
                .FType = SAFDataType.SAFObject
                ' All twelve taxonomy links share this LinkObject and query; only Name and
                ' LinkProperty.Value change between them. A new link therefore needs both a key
                ' field and a link field whose names match this pattern.
                .LinkObject = "FRTAXONOMYTYPE"
                .LinkAttributes = LinkAttributeEnum.SAFDeleteNull
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRTAXONOMYTYPE1"
                End With
            End With
            .Add(NewField)

            'FRTAXONOMYTYPE2
            NewField = .newField
            With NewField
                .Name = "FRTAXONOMYTYPE2"
                .FType = SAFDataType.SAFObject
                .LinkObject = "FRTAXONOMYTYPE"
                .LinkAttributes = LinkAttributeEnum.SAFDeleteNull
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRTAXONOMYTYPE2"
                End With
            End With
            .Add(NewField)

            'FRTAXONOMYTYPE3
            NewField = .newField
            With NewField
                .Name = "FRTAXONOMYTYPE3"
                .FType = SAFDataType.SAFObject
                .LinkObject = "FRTAXONOMYTYPE"
                .LinkAttributes = LinkAttributeEnum.SAFDeleteNull
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRTAXONOMYTYPE3"
                End With
            End With
            .Add(NewField)

            'FRTAXONOMYTYPE4
            NewField = .newField
            With NewField
                .Name = "FRTAXONOMYTYPE4"
                .FType = SAFDataType.SAFObject
                .LinkObject = "FRTAXONOMYTYPE"
                .LinkAttributes = LinkAttributeEnum.SAFDeleteNull
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRTAXONOMYTYPE4"
                End With
            End With
            .Add(NewField)

            'FRTAXONOMYTYPE5
            NewField = .newField
            With NewField
                .Name = "FRTAXONOMYTYPE5"
                .FType = SAFDataType.SAFObject
                .LinkObject = "FRTAXONOMYTYPE"
                .LinkAttributes = LinkAttributeEnum.SAFDeleteNull
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRTAXONOMYTYPE5"
                End With
            End With
            .Add(NewField)

            'FRTAXONOMYTYPE6
            NewField = .newField
            With NewField
                .Name = "FRTAXONOMYTYPE6"
                .FType = SAFDataType.SAFObject
                .LinkObject = "FRTAXONOMYTYPE"
                .LinkAttributes = LinkAttributeEnum.SAFDeleteNull
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRTAXONOMYTYPE6"
                End With
            End With
            .Add(NewField)

            'FRTAXONOMYTYPE7
            NewField = .newField
            With NewField
                .Name = "FRTAXONOMYTYPE7"
                .FType = SAFDataType.SAFObject
                .LinkObject = "FRTAXONOMYTYPE"
                .LinkAttributes = LinkAttributeEnum.SAFDeleteNull
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRTAXONOMYTYPE7"
                End With
            End With
            .Add(NewField)

            'FRTAXONOMYTYPE8
            NewField = .newField
            With NewField
                .Name = "FRTAXONOMYTYPE8"
                .FType = SAFDataType.SAFObject
                .LinkObject = "FRTAXONOMYTYPE"
                .LinkAttributes = LinkAttributeEnum.SAFDeleteNull
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRTAXONOMYTYPE8"
                End With
            End With
            .Add(NewField)

            'FRTAXONOMYTYPE9
            NewField = .newField
            With NewField
                .Name = "FRTAXONOMYTYPE9"
                .FType = SAFDataType.SAFObject
                .LinkObject = "FRTAXONOMYTYPE"
                .LinkAttributes = LinkAttributeEnum.SAFDeleteNull
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRTAXONOMYTYPE9"
                End With
            End With
            .Add(NewField)

            'FRTAXONOMYTYPE10
            NewField = .newField
            With NewField
                .Name = "FRTAXONOMYTYPE10"
                .FType = SAFDataType.SAFObject
                .LinkObject = "FRTAXONOMYTYPE"
                .LinkAttributes = LinkAttributeEnum.SAFDeleteNull
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRTAXONOMYTYPE10"
                End With
            End With
            .Add(NewField)

            'FRTAXONOMYTYPE11
            NewField = .newField
            With NewField
                .Name = "FRTAXONOMYTYPE11"
                .FType = SAFDataType.SAFObject
                .LinkObject = "FRTAXONOMYTYPE"
                .LinkAttributes = LinkAttributeEnum.SAFDeleteNull
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRTAXONOMYTYPE11"
                End With
            End With
            .Add(NewField)

            'FRTAXONOMYTYPE
            NewField = .newField
            With NewField
                .Name = "FRTAXONOMYTYPE"
                .FType = SAFDataType.SAFObject
                .LinkObject = "FRTAXONOMYTYPE"
                .LinkAttributes = LinkAttributeEnum.SAFDeleteNull
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    ' The unnumbered link reads from the unnumbered key field, IDFRTAXONOMYTYPE.
                    .Value = "IDFRTAXONOMYTYPE"
                End With
            End With
            .Add(NewField)

        End With
        ' The default query covers every row of FPREPORTCUSTOMROW. The Query property setter can
        ' replace it later, because it writes the same mData.Query.
        mData.Query = "SELECT * FROM FPREPORTCUSTOMROW"
    End Sub


    'IMPLEMENTATION OF ISAFObject
    Private ReadOnly Property SAFType() As String Implements ISAFObject.SAFType
        Get
            ' This constant equals the class name and the prefix of the index names given under
            ' SAFClusterFields.
            SAFType = "FPReportCustomRow"
        End Get
    End Property

    ''' <summary>
    ''' This member and the editing, navigation and count members below pass straight to mData and
    ''' return its result unchanged. They add no checks of their own, so each one depends on
    ''' SAFConnect having been set first.
    ''' </summary>
    Private Function Init() As Boolean Implements ISAFObject.Init
        Init = mData.Init
    End Function

    Private Function AddNew() As Boolean Implements ISAFObject.AddNew
        AddNew = mData.AddNew
    End Function


    Private Function Update() As Boolean Implements ISAFObject.Update
        Update = mData.Update
    End Function

    Private Function CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        CancelUpdate = mData.CancelUpdate
    End Function

    Private Function Delete() As Boolean Implements ISAFObject.Delete
        Delete = mData.Delete
    End Function

    ''' <summary>
    ''' Both the offset and the optional start position are passed through untouched. start stays
    ''' Nothing when the caller omits it.
    ''' </summary>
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

    ''' <summary>
    ''' The defaults are declared here, so a call that omits the arguments sends True, False, False
    ''' to mData explicitly.
    ''' </summary>
    Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindNext) As Boolean Implements ISAFObject.Find
        Find = mData.Find(vFind, direction)
    End Function

    ''' <summary>
    ''' Replacing the structure through mData does not touch the Attributes getter. That getter
    ''' still reports ID, IDFPREPORTROW and IDFQDESCCUSTOMROW under SAFClusterFields.
    ''' </summary>
    Private Function ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        ChangeStructure = mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property LinkProperty() As SAFTypeLibNET.ISAFProperty Implements ISAFObject.LinkProperty
        Get
            LinkProperty = mData.LinkProperty
        End Get
    End Property

    'PERSISTENCE
    Private Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        ' A rows value of -1, the default here, is forwarded as is; this class gives it no meaning
        ' of its own.
        GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
    End Function


    'COLLECTIONS
    Private ReadOnly Property Fields() As ISAFFields Implements ISAFObject.Fields
        Get
            ' This returns whatever mData.Fields returns, which is the collection InitFields
            ' filled. It is not a separate list kept by this wrapper.
            Fields = mData.Fields
        End Get
    End Property

    'PROPERTIES
    Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            ' The getter forwards the name whole. Unlike the setter, it does not split dotted
            ' names into linked objects.
            ISAFObject_Field = mData.Field(pIndex)
        End Get
        Set(ByVal value As Object)
            ' Object references other than strings are assigned with a property Set. Strings,
            ' numbers and other values take the value path below, even though strings are
            ' references.
            If IsReference(value) AndAlso Not TypeOf (value) Is String Then
                mData.Field(pIndex) = value
            Else
                ' InStr returns a 1-based position, so only the first dot splits the name. For
                ' "FPREPORTROW.ID" the dot is at position 12: Left(pIndex, 11) gives "FPREPORTROW"
                ' and Mid(pIndex, 13) gives "ID".
                If InStr(1, pIndex, ".") > 0 Then
                    ' Every dotted write sets attribute 7 to True on mData before the linked
                    ' object is fetched. No code in this class ever sets it back.
                    mData.let_Attributes(7, True)
                    Dim point As Integer
                    Dim o As ISAFObject

                    point = InStr(1, pIndex, ".")
                    ' The prefix must name an object field such as FPREPORTROW. If that field
                    ' holds Nothing, the write on the next line throws a NullReferenceException.
                    o = mData.Field(Left(pIndex, point - 1))
                    ' The rest of the name goes through the linked object's own Field setter. Any
                    ' further dots are left to that object to handle.
                    o.Field(Mid(pIndex, point + 1)) = value
                Else
                    ' A name with no dot is set on mData by value.
                    mData.let_Field(pIndex, value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Order, Filter and Query read and write mData directly. The wrapper keeps no copy of any of
    ''' them.
    ''' </summary>
    Private Property ISAFObject_Order() As String Implements ISAFObject.Order
        Get
            ISAFObject_Order = mData.Order
        End Get
        Set(ByVal value As String)
            mData.Order = value
        End Set
    End Property

    Private Property ISAFObject_Filter() As String Implements ISAFObject.Filter
        Get
            ISAFObject_Filter = mData.Filter
        End Get
        Set(ByVal value As String)
            mData.Filter = value
        End Set
    End Property

    Private Property ISAFObject_Query() As String Implements ISAFObject.Query
        Get
            ISAFObject_Query = mData.Query
        End Get
        Set(ByVal value As String)
            ' Setting this replaces the default SELECT that InitFields assigned.
            mData.Query = value
        End Set
    End Property

    ''' <summary>
    ''' BOF and EOF report mData's cursor position unchanged.
    ''' </summary>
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
    ''' Reading this property has a side effect. When mData is invalid, its SAFErrorDescription
    ''' attribute is copied into mErrorDescription, which the Attributes getter returns for
    ''' SAFErrorDescription. A later successful check leaves the old text in place.
    ''' </summary>
    Private ReadOnly Property IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            Dim lIsValid As Boolean
            ' This reads the inner object's own error attribute, not this class's Attributes
            ' getter, which would only return the cached text.
            lIsValid = mData.IsValid
            If Not lIsValid Then
                mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)
                IsValid = False
                Exit Property
            End If
            ' Once past the check above, lIsValid is True, so the EOF branch and the final
            ' assignment both return True. The result therefore always equals mData.IsValid.
            If mData.EOF Then
                IsValid = True
                Exit Property
            End If
            IsValid = lIsValid
        End Get
    End Property

    ''' <summary>
    ''' A bookmark read from mData can be assigned back here to return to that record.
    ''' </summary>
    Private Property Bookmark() As Object Implements ISAFObject.Bookmark
        Get
            Bookmark = mData.Bookmark
        End Get
        Set(ByVal vBM As Object)
            mData.Bookmark = vBM
        End Set
    End Property

    'atributos del objeto
    Private Property ISAFObject_Attributes(ByVal index As SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            ' Four attributes are answered here without asking mData, and every other index is
            ' forwarded to it. The SAFClusterFields answer is a new params object built on each
            ' call.
            Dim params As ISAFParams
            Select Case index
                Case ISAFObjectAttributeEnum.SAFClusterFields
                    ' The paths map "Clustered" and "Primary" to ID. Each
                    ' I_FPReportCustomRow_<column> entry names one secondary index, with "Field_1"
                    ' giving its column. They mirror the IndexType settings in InitFields, so an
                    ' index added there needs a matching entry here.
                    params = mSAFConnect.Parent.newISAFParams
                    params.set_ParamsValue(New String() {"Clustered"}, "ID")
                    params.set_ParamsValue(New String() {"Primary"}, "ID")

                    params.set_ParamsValue(New String() {"I_FPReportCustomRow_IDFPREPORTROW", "Field_1"}, "IDFPREPORTROW")
                    params.set_ParamsValue(New String() {"I_FPReportCustomRow_IDFQDESCCUSTOMROW", "Field_1"}, "IDFQDESCCUSTOMROW")

                    ISAFObject_Attributes = params
                Case ISAFObjectAttributeEnum.SAFErrorDescription
                    ' This returns the text cached by the last failed IsValid call. Asking here
                    ' does not consult mData.
                    ISAFObject_Attributes = mErrorDescription
                Case ISAFObjectAttributeEnum.SAFIsGroup
                    ' IsGroup and IsStatic are fixed at False, whatever mData would report.
                    ISAFObject_Attributes = False
                Case ISAFObjectAttributeEnum.SAFIsStatic
                    ISAFObject_Attributes = False
                Case Else
                    ISAFObject_Attributes = mData.Attributes(index)
            End Select
        End Get
        Set(ByVal value As Object)
            ' The setter has no local cases, so every index, SAFErrorDescription included, is
            ' written to mData. The getter still answers those four indexes from this class. As in
            ' the Field setter, non-string objects are Set and everything else is passed by value.
            If IsReference(value) AndAlso Not TypeOf (value) Is String Then
                mData.Attributes(index) = value
            Else
                mData.let_Attributes(index, value)
            End If
        End Set
    End Property

    Private Property ISAFObject_Tag() As Object Implements ISAFObject.Tag
        Get
            ' Tag is kept on mData, not on this wrapper.
            ISAFObject_Tag = mData.Tag
        End Get
        Set(ByVal value As Object)
            mData.Tag = value
        End Set
    End Property

    ' Property SAFConnect (System.__ComObject)
    Private Property ISAFObject_SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            ISAFObject_SAFConnect = mSAFConnect
        End Get
        Set(ByVal vSAFDb As ISAFConnect)
            ' The connection is stored on every set, and Execute and the Attributes getter build
            ' their params objects from it. mData is only created once, though, so
            ' mData.SAFConnect keeps the first connection given.
            mSAFConnect = vSAFDb
            If mData Is Nothing Then
                ' The order matters: mData must exist before it gets its parent and connection,
                ' and InitFields needs mData.Fields to exist.
                mData = mSAFConnect.GetISAFObjectImpl()
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The parent set here belongs to this wrapper only. The inner object's parent stays this
    ''' wrapper itself.
    ''' </summary>
    Private Property ISAFObject_Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            ISAFObject_Parent = mParent
        End Get
        Set(ByVal value As ISAFObject)
            mParent = value
        End Set
    End Property

End Class
