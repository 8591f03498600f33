' Exposes one relation record that ties an FRCOMPANYTYPE to an FRROLE as a COM-visible ISAFObject,
' passing almost every member to an inner ISAFObject supplied by the connection. Assigning
' SAFConnect must come first: the first assignment creates the inner object, points its Parent at
' this wrapper, hands it the connection and builds the field list and base query in InitFields.
' After that, navigation, editing, ordering, filtering and row retrieval go straight to the inner
' object. Only Execute, the Field setter, IsValid and a few Attributes indexes add logic of their
' own here.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

<ClassInterface(ClassInterfaceType.None), _
 ComVisible(True), _
 ComDefaultInterface(GetType(ISAFObject)), _
 ProgId("FRCompanyTypeRel_NET.FRCompanyTypeRel")> _
Public Class FRCompanyTypeRel
    Implements ISAFObject

    ''' <summary>
    ''' Connection set through the SAFConnect property; its Parent creates the params objects used
    ''' by Execute and by the clustered-index attribute, so those members raise
    ''' NullReferenceException until SAFConnect has been assigned.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Inner object, created once on the first SAFConnect assignment; every delegated member
    ''' dereferences it, so none of them work before that assignment.
    ''' </summary>
    Private mData As ISAFObject
    ''' <summary>
    ''' Only stored and returned; the inner object's Parent is this wrapper, not this value.
    ''' </summary>
    Private mParent As ISAFObject
    ''' <summary>
    ''' Filled only when IsValid fails and read back through OBJECT_LAST_ERROR_MESSAGE; it is never
    ''' cleared, so it keeps the last failure's text after later successful checks.
    ''' </summary>
    Private mErrorDescription As String = ""


    ''' <summary>
    ''' params is ByRef, so a params object created here is handed back to the caller; a params
    ''' object the caller supplies is passed on unchanged and pID is ignored.
    ''' </summary>
    Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = Nothing) As Object Implements ISAFObject.Execute
        'Check Parameters
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams()
            ' An omitted Integer defaults to 0, so this is a nonzero test; Execute("X", , 5) sends
            ' ID 5, while an ID of 0 can never be sent this way.
            If pID <> Nothing Then
                SAFServFunctions.ParamsValue(params, "ID", "1") = pID
            End If
        End If

        'Call method
        Return mData.Execute(name, params)

    End Function

    ''' <summary>
    ''' Clears and rebuilds the inner field list, so running it again loses nothing but any custom
    ''' fields; it runs only from the SAFConnect setter, right after the inner object exists.
    ''' </summary>
    Private Sub InitFields()
        Dim field As ISAFField
        Dim fields As ISAFFields = mData.Fields

        fields.Clear()


        'ID
        '---------------------------------
        field = fields.newField()
        ' Record key: a visible, mandatory long with a unique index, also reported as the
        ' clustered and primary key by the Attributes getter.
        With field
            .Name = "ID"
            .FType = SAFDataType.T_LONG
            .Attributes(ISAFFieldAttributeEnum.FIELD_VISIBLE) = True
            .Attributes(ISAFFieldAttributeEnum.FIELD_MANDATORY) = True
            .IndexType = IndexTypeEnum.UNIQUE_INDEX
        End With
        fields.Add(field)


        'SYS_FLAGS
        '---------------------------------
        field = fields.newField()
        ' Mandatory word-sized flag field with no index.
        With field
            .Name = "SYS_FLAGS"
            .FType = SAFDataType.T_WORD
            .Attributes(ISAFFieldAttributeEnum.FIELD_MANDATORY) = True
        End With
        fields.Add(field)

        'SAFINDEX
        '---------------------------------
        field = fields.newField()
        ' Read-only text of at most 127 characters, marked as the component index.
        With field
            .Name = "SAFINDEX"
            .FType = SAFDataType.T_TEXT
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.FIELD_READONLY) = True
            .Attributes(ISAFFieldAttributeEnum.FIELD_COMPONENT_INDEX) = True
        End With
        fields.Add(field)


        'IDFRCOMPANYTYPE
        '---------------------------------
        field = fields.newField()
        ' Mandatory reference to the company type, with a normal index matching the
        ' I_FRCompanyTypeRel_IDFRCOMPANYTYPE entry described in Attributes.
        With field
            .name = "IDFRCOMPANYTYPE"
            .FType = SAFDataType.T_LONG
            .Attributes(ISAFFieldAttributeEnum.FIELD_MANDATORY) = True
            .Attributes(ISAFFieldAttributeEnum.FIELD_REASON) = True
            .IndexType = IndexTypeEnum.NORMAL_INDEX
        End With
        fields.Add(field)


        'IDFRROLE
        '---------------------------------
        field = fields.newField()
        ' Mandatory reference to the role, indexed like IDFRCOMPANYTYPE and matching the
        ' I_FRCompanyTypeRel_IDFRROLE entry.
        With field
            .name = "IDFRROLE"
            .FType = SAFDataType.T_LONG
            .Attributes(ISAFFieldAttributeEnum.FIELD_MANDATORY) = True
            .Attributes(ISAFFieldAttributeEnum.FIELD_REASON) = True
            .IndexType = IndexTypeEnum.NORMAL_INDEX
        End With
        fields.Add(field)


        'FRCOMPANYTYPE
        '---------------------------------
        field = fields.newField()
        ' Linked-object field: the link property pairs the FRCOMPANYTYPE object's ID with this
        ' row's IDFRCOMPANYTYPE, and LinkQuery selects that object by ID.
        With field
            .name = "FRCOMPANYTYPE"
            .FType = SAFDataType.PROPERTY_
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRCOMPANYTYPE"
            End With
            .LinkObject = "FRCOMPANYTYPE"
            .LinkAttributes = LinkAttributeEnum.CURRENCY_COMPANY_LINK
            .LinkQuery = "ID=<?>"
        End With
        fields.Add(field)


        'FRROLE
        '---------------------------------
        field = fields.newField()
        ' Same link pattern as FRCOMPANYTYPE, resolving the FRROLE object from IDFRROLE.
        With field
            .name = "FRROLE"
            .FType = SAFDataType.PROPERTY_
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRROLE"
            End With
            .LinkObject = "FRROLE"
            .LinkAttributes = LinkAttributeEnum.CURRENCY_COMPANY_LINK
            .LinkQuery = "ID=<?>"
        End With
        fields.Add(field)


        ' Base query over every row and column of the table; the Order, Filter and Query setters
        ' later change it on the inner object.
        mData.Query = "SELECT * FROM FRCOMPANYTYPEREL"

    End Sub

    '************************ Interface ************************************

    '---Properties
    Private ReadOnly Property ISAFObject_SAFType() As String Implements ISAFObject.SAFType
        Get
            Return "FRCompanyTypeRel"
        End Get
    End Property
    '---

    '---Methods
    Private Function ISAFObject_Init() As Boolean Implements ISAFObject.Init
        ' The fields were already defined when SAFConnect was assigned, so Init only forwards the
        ' call.
        Return mData.Init

    End Function

    Private Function ISAFObject_AddNew() As Boolean Implements ISAFObject.AddNew

        Return mData.AddNew

    End Function

    Private Function ISAFObject_Update() As Boolean Implements ISAFObject.Update

        Return mData.Update

    End Function

    Private Function ISAFObject_CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        Return mData.CancelUpdate

    End Function

    Private Function ISAFObject_Delete() As Boolean Implements ISAFObject.Delete
        Return mData.Delete

    End Function

    ''' <summary>
    ''' Moves by a relative offset, optionally from a start position or bookmark, as the inner
    ''' object interprets it.
    ''' </summary>
    Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
        Return mData.Move(off, start)

    End Function

    Private Function ISAFObject_FirstRec() As Boolean Implements ISAFObject.FirstRec
        Return mData.FirstRec

    End Function

    Private Function ISAFObject_LastRec() As Boolean Implements ISAFObject.LastRec
        Return mData.LastRec

    End Function

    Private Function ISAFObject_PrevRec() As Boolean Implements ISAFObject.PrevRec
        Return mData.PrevRec

    End Function

    Private Function ISAFObject_NextRec() As Boolean Implements ISAFObject.NextRec
        Return mData.NextRec

    End Function

    Private ReadOnly Property ISAFObject_Count() As Integer Implements ISAFObject.Count
        Get
            Return mData.Count

        End Get
    End Property

    ''' <summary>
    ''' The defaults ask for a member requery that is neither deep nor local.
    ''' </summary>
    Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        Return mData.Requery(memberQuery, deep, localQuery)

    End Function

    Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.FIND_NEXT) As Boolean Implements ISAFObject.Find
        Return mData.Find(vFind, direction)

    End Function

    Private Function ISAFObject_ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        Return mData.ChangeStructure(newFields)

    End Function

    Private ReadOnly Property ISAFObject_LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
        Get

            Return mData.LinkProperty

        End Get
    End Property

    ''' <summary>
    ''' rows = -1 is forwarded unchanged, and the inner object decides how many rows that returns.
    ''' </summary>
    Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        Return mData.GetRows(rows, start, fields, includeBookmarks)

    End Function


    '---Fields
    Private ReadOnly Property ISAFObject_Fields() As ISAFFields Implements ISAFObject.Fields
        Get
            Return mData.Fields
        End Get
    End Property

    Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            Return mData.Field(pIndex)

        End Get
        Set(ByVal value As Object)

            ' Object references other than strings, such as linked objects, are assigned to the
            ' named field directly, with no dotted-path handling.
            If IsReference(value) AndAlso TypeOf value IsNot String Then
                mData.Field(pIndex) = value
            Else
                ' A dotted name sets a field inside a linked object: for "FRROLE.NAME" pos is 7,
                ' so the value goes to field "NAME" of the object held in field "FRROLE". Only the
                ' first dot splits, so "A.B.C" passes "B.C" on to object A.
                Dim pos As Integer = InStr(1, pIndex, ".")
                If pos > 0 Then
                    ' Propagation is switched on before the linked object is changed and is left
                    ' on afterwards.
                    mData.Attributes(ISAFObjectAttributeEnum.OBJECT_PROPAGATE) = True
                    Dim fObject As ISAFObject = mData.Field(Left(pIndex, pos - 1))
                    fObject.Field(Mid(pIndex, pos + 1)) = value
                Else
                    mData.Field(pIndex) = value
                End If
            End If

        End Set
    End Property


    '---Data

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

    Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            ' A failed inner check saves its message for OBJECT_LAST_ERROR_MESSAGE. Both other
            ' branches return True, so at EOF or not, a passing check always yields True.
            Dim retVal As Boolean = mData.IsValid

            If (Not retVal) Then
                mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.OBJECT_LAST_ERROR_MESSAGE)
                Return False
            ElseIf mData.EOF() Then
                Return True
            Else
                Return retVal
            End If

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


    '---ISAFAttributes
    Private Property ISAFObject_Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            Select Case index
                ' Builds a new params object on every read, naming ID as clustered and primary key
                ' and adding two single-field secondary indexes.
                Case ISAFObjectAttributeEnum.OBJECT_CLUSTERED_INDEX
                    Dim objectParams As ISAFParams = mSAFConnect.Parent.newISAFParams

                    SAFServFunctions.ParamsValue(objectParams, "Clustered") = "ID"
                    SAFServFunctions.ParamsValue(objectParams, "Primary") = "ID"

                    SAFServFunctions.ParamsValue(objectParams, "I_FRCompanyTypeRel_IDFRCOMPANYTYPE", "Field_1") = "IDFRCOMPANYTYPE"
                    SAFServFunctions.ParamsValue(objectParams, "I_FRCompanyTypeRel_IDFRROLE", "Field_1") = "IDFRROLE"
                    Return objectParams

                Case ISAFObjectAttributeEnum.OBJECT_LAST_ERROR_MESSAGE
                    Return mErrorDescription

                ' OBJECT_CUSTOMIZE and OBJECT_DENY_PROPERTY_FILL always read False here, whatever
                ' the inner object holds.
                Case ISAFObjectAttributeEnum.OBJECT_CUSTOMIZE
                    Return False
                Case ISAFObjectAttributeEnum.OBJECT_DENY_PROPERTY_FILL
                    Return False
                Case Else
                    Return mData.Attributes(index)
            End Select

        End Get
        Set(ByVal value As Object)
            ' Every value, whether a reference or not, is stored on the inner object, so writing
            ' one of the indexes answered above does not change what the getter returns.
            If IsReference(value) AndAlso TypeOf value IsNot String Then
                mData.Attributes(index) = value
            Else
                mData.Attributes(index) = value
            End If

        End Set
    End Property


    Private Property ISAFObject_Tag() As Object Implements ISAFObject.Tag
        Get
            ' The tag is kept on the inner object, not on this wrapper.
            Return mData.Tag
        End Get
        Set(ByVal value As Object)
            mData.Tag = value

        End Set
    End Property

    '   ISAFConnect Interface
    Private Property ISAFObject_SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            Return mSAFConnect

        End Get
        Set(ByVal value As ISAFConnect)
            ' A later assignment replaces only this field; the existing inner object keeps the
            ' connection it was first given.
            mSAFConnect = value

            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                ' The inner object's Parent must be this wrapper, while this wrapper's own Parent
                ' is the separate mParent value.
                mData.Parent = Me

                mData.SAFConnect = mSAFConnect
                ' Must follow the creation of mData, because InitFields works on the inner
                ' object's field list and query.
                InitFields()
            End If

        End Set
    End Property


    '   ISAFParent


    Private Property ISAFObject_Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            ' The value is only stored and returned; nothing in this class reads it.
            Return mParent
        End Get
        Set(ByVal value As ISAFObject)
            mParent = value
        End Set
    End Property


End Class
