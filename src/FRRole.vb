' Defines a COM-visible record object for the FRROLE table. It implements ISAFObject by wrapping a
' second ISAFObject that it gets from the connection, and most members simply pass through to it.
' Setting SAFConnect must come first: that call creates the inner object once, makes this class
' its parent and builds the field list and query through InitFields. The class adds its own
' behaviour in a few places. IsValid requires a Code, Update stamps DXCode, TS and SYS_FLAGS and
' checks uniqueness first, and Attributes returns fixed index, relation and permission data.
' Option Compare Text makes the string comparisons here case-insensitive unless a call names
' CompareMethod.Binary.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFTypeLibNET.ISAFObjectAttributeEnum
Imports Mellaria.SAF.SAFTypeLibNET.ISAFFieldAttributeEnum
Imports Mellaria.SAF.SAFTypeLibNET.SAFDataType
Imports Mellaria.SAF.SAFTypeLibNET.IndexTypeEnum
Imports Mellaria.SAF.SAFTypeLibNET.LinkAttributeEnum
Imports Mellaria.SAF.ServFunctions
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF

''' <summary>
''' With ClassInterfaceType.None and ISAFObject as the default interface, COM clients reach this
''' object only through ISAFObject, which is why every member below can be Private.
''' </summary>
<ClassInterface(ClassInterfaceType.None), _
 ComVisible(True), _
 ProgId("FRRole_NET.FRRole"), _
 ComDefaultInterface(GetType(Mellaria.SAF.SAFTypeLibNET.ISAFObject))> _
Public Class FRRole
    Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject

#Region " Component member variables "

    ''' <summary>
    ''' Stays Nothing until the SAFConnect setter runs, and every member that uses it depends on
    ''' that order.
    ''' </summary>
    Private mSAFConnect As Mellaria.SAF.SAFTypeLibNET.ISAFConnect
    ''' <summary>
    ''' The inner object that does the real record work. It is created once in the SAFConnect
    ''' setter, and until then any member that touches it fails on Nothing.
    ''' </summary>
    Private mData As Mellaria.SAF.SAFTypeLibNET.ISAFObject
    Private mParent As Mellaria.SAF.SAFTypeLibNET.ISAFObject
    ''' <summary>
    ''' The message returned when Attributes is read with LastErrCode. IsValid and Update fill it,
    ''' and it is never cleared in this class.
    ''' </summary>
    Private mErrorDescription As String = ""

#End Region

#Region " SAFTypeLibNET.ISAFObject implementation "

    Private ReadOnly Property IsValid() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.IsValid
        Get
            ' If the inner object already reports a problem, its LastErrCode is copied here so
            ' that a later read of LastErrCode through this wrapper returns the same text.
            If (Not mData.IsValid) Then
                mErrorDescription = CStr(mData.Attributes(SAFObjectAttributeEnumLastErrCode))
                IsValid = False
            Else
                ' With no current record there is nothing to check, so an empty or fully passed
                ' set counts as valid.
                If mData.EOF Then
                    IsValid = True
                Else
                    ' OrElse matters here: when the value is DBNull, CStr would fail, and the
                    ' short circuit stops it from running. Under Option Compare Text the
                    ' comparison with "" holds only for the empty string.
                    If IsDBNull(mData.Field("Code")) OrElse CStr(mData.Field("Code")) = "" Then
                        ' The message is two translated pieces joined with no separator: the label
                        ' for Code followed by the must-have-a-value text.
                        mErrorDescription = mSAFConnect.Parent.Translate("Code", _
                                        SAFLanguageEnum.SAFLanguageEnumDefault, SAFLanguageEnum.mastercode) & _
                                        mSAFConnect.Parent.Translate("Err_MustHaveAValue", _
                                        SAFLanguageEnum.SAFLanguageEnumDefault, SAFLanguageEnum.mastercode)
                        IsValid = False
                        ' Exit Property is safe here because IsValid was set to False on the line
                        ' before.
                        Exit Property
                    End If


                    IsValid = True
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' The params argument is ByRef, so a caller that passes Nothing gets back the parameter set
    ''' that was created here.
    ''' </summary>
    Private Function Execute(ByVal name As String, Optional ByRef params As Mellaria.SAF.SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            If pID <> 0 Then
                ' The ID is written only when a non-zero pID comes with empty params. Params that
                ' the caller supplies are passed on untouched, and 0 is always sent to the inner
                ' Execute in place of pID.
                SAFServFunctions.ParamsValue(params, "ID", "1") = pID
            End If
        End If
        Return mData.Execute(name, params, 0)
    End Function

    Private Sub InitFields()
        Dim mFields As Mellaria.SAF.SAFTypeLibNET.ISAFFields
        Dim mField As Mellaria.SAF.SAFTypeLibNET.ISAFField

        mFields = mData.Fields
        ' Clearing first means the field list holds exactly these columns, even if the list
        ' already had entries.
        mFields.Clear()

        mField = mFields.newField
        With mField
            .Name = "ID"
            .FType = SAFDataTypeEnumSAFInteger
            .Attributes(SAFFieldAttributeEnumPrimary) = True
            .Attributes(SAFFieldAttributeEnumRequired) = True
            .IndexType = 2
        End With
        mFields.Add(mField)

        mField = mFields.newField
        With mField
            .Name = "SYS_FLAGS"
            .FType = SAFDataTypeEnumSAFNumeric
            .Attributes(SAFFieldAttributeEnumRequired) = True
        End With
        mFields.Add(mField)

        mField = mFields.newField
        With mField
            .Name = "RECORD_STATE"
            .FType = SAFDataTypeEnumSAFCString
            .Size = 1
            ' RECORD_STATE, NAME, DXCODE and CODE are marked Protected, and all but RECORD_STATE
            ' are also Hidden. Writes still go through Field and Update as usual.
            .Attributes(SAFFieldAttributeEnumProtected) = True
        End With
        mFields.Add(mField)

        mField = mFields.newField
        With mField
            .Name = "TS"
            .FType = SAFDataTypeEnumSAFTimeStamp
            .Attributes(SAFFieldAttributeEnumRequired) = True
        End With
        mFields.Add(mField)

        mField = mFields.newField
        With mField
            .Name = "SAFINDEX"
            .FType = SAFDataTypeEnumSAFCString
            .Size = 127
            .Attributes(SAFFieldAttributeEnumHidden) = True
            .Attributes(SAFFieldAttributeEnumRequired) = True
        End With
        mFields.Add(mField)

        mField = mFields.newField
        With mField
            .Name = "NAME"
            .FType = SAFDataTypeEnumSAFCString
            .Size = 127
            .Attributes(SAFFieldAttributeEnumHidden) = True
            .Attributes(SAFFieldAttributeEnumProtected) = True
        End With
        mFields.Add(mField)

        mField = mFields.newField
        With mField
            .Name = "DXCODE"
            .FType = SAFDataTypeEnumSAFCString
            .Size = 127
            .Attributes(SAFFieldAttributeEnumHidden) = True
            .Attributes(SAFFieldAttributeEnumProtected) = True
            ' DXCODE and CODE are both unique. These index types match the U_FRRole_DXCODE and
            ' U_FRRole_CODE entries that Attributes returns for ClusterIndex, and they are what
            ' Update checks with CheckUniqueFields.
            .IndexType = IndexTypeEnumUnique
        End With
        mFields.Add(mField)

        mField = mFields.newField
        With mField
            .Name = "CODE"
            .FType = SAFDataTypeEnumSAFCString
            .Size = 127
            .Attributes(SAFFieldAttributeEnumHidden) = True
            .Attributes(SAFFieldAttributeEnumProtected) = True
            .IndexType = IndexTypeEnumUnique
        End With
        mFields.Add(mField)

        mField = mFields.newField
        With mField
            ' Both object fields link child objects by IDFRROLE. The <?> placeholder in LinkQuery
            ' and the link property named IDFRROLE with value ID both tie the child column to this
            ' record's ID.
            .Name = "FRROLEREL"
            .FType = SAFDataTypeEnumSAFObject
            .LinkObject = "FRROLEREL"
            .LinkAttributes = LinkAttributeEnumLinkDirect
            .LinkQuery = "IDFRROLE=<?>"
            With .LinkProperty
                .Name = "IDFRROLE"
                .Value = "ID"
            End With
        End With
        mFields.Add(mField)

        mField = mFields.newField
        With mField
            .Name = "FRCOMPANYTYPEREL"
            .FType = SAFDataTypeEnumSAFObject
            .LinkObject = "FRCOMPANYTYPEREL"
            ' FRCOMPANYTYPEREL is linked as dependent, while FRROLEREL above is linked as direct.
            .LinkAttributes = LinkAttributeEnumLinkDependent
            .LinkQuery = "IDFRROLE=<?>"
            With .LinkProperty
                .Name = "IDFRROLE"
                .Value = "ID"
            End With
        End With
        mFields.Add(mField)
        ' The query is set only after all the fields are defined.
        mData.Query = "SELECT * FROM FRROLE"
    End Sub

    Private ReadOnly Property SAFType() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.SAFType
        Get
            Return "FRRole"
        End Get
    End Property

    ''' <summary>
    ''' Init, AddNew, CancelUpdate, Delete, the navigation calls and the simple properties below
    ''' pass straight to the inner object and return its result unchanged.
    ''' </summary>
    Private Function Init() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Init
        Return mData.Init()
    End Function

    Private Function AddNew() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.AddNew
        Return mData.AddNew()
    End Function

    Private Function Update() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Update
        Dim UniqueFields As String
        ' A missing DXCode is generated. An existing one is replaced by Code only when the global
        ' UpdateRegisterXML user option is on (its default is 0), so otherwise it keeps its value.
        If IsDBNull(mData.Field("DXCode")) OrElse CStr(mData.Field("DXCode")) = "" Then
            mData.Field("DXCode") = SAFServFunctions.GetDXCode(mData, "")
        Else
            If mSAFConnect.GetUserOption(SAFUserOptionsEnum.SAF_UO_GLOBAL, "GDocument", "UpdateRegisterXML", 0, False) Then
                mData.Field("DXCode") = mData.Field("Code")
            End If
        End If

        ' The stamp is written before the uniqueness check, so a rejected update still changes TS
        ' in the buffer until CancelUpdate discards it.
        mData.Field("TS") = Now
        ' Clears only the archive bit, 256, and keeps every other bit. For example 260 becomes
        ' 260 And (260 Xor 256) = 260 And 4 = 4, while 5 stays 5 And 261 = 5.
        mData.let_Field("SYS_FLAGS", CInt(mData.Field("SYS_FLAGS")) And (CInt(mData.Field("SYS_FLAGS")) Xor SAFSysFlagsEnum.SAF_SYSFLAG_ARCHIVE))
        ' CheckUniqueFields returns an empty string when there is no conflict. Any other text is
        ' used directly as the error message.
        UniqueFields = SAFServFunctions.CheckUniqueFields(mData)
        If UniqueFields <> "" Then
            ' On a conflict the pending edit is cancelled and the Changed flag is cleared. The
            ' message is stored both here and in the inner object's LastErrCode, because reads of
            ' LastErrCode through this class return mErrorDescription while writes go to the inner
            ' object.
            CancelUpdate()
            mData.Attributes(SAFObjectAttributeEnumChanged) = False
            mErrorDescription = UniqueFields
            mData.Attributes(SAFObjectAttributeEnumLastErrCode) = UniqueFields
            Update = False
        Else
            Update = mData.Update()
        End If
    End Function

    Private Function CancelUpdate() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.CancelUpdate
        Return mData.CancelUpdate()
    End Function

    Private Function Delete() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Delete
        Return mData.Delete()
    End Function
    Private Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Move
        Return mData.Move(off, start)
    End Function

    Private Function FirstRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.FirstRec
        Return mData.FirstRec()
    End Function

    Private Function LastRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.LastRec
        Return mData.LastRec()
    End Function

    Private Function PrevRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.PrevRec
        Return mData.PrevRec()
    End Function

    Private Function NextRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.NextRec
        Return mData.NextRec()
    End Function

    Private ReadOnly Property Count() As Integer Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Count
        Get
            Return mData.Count
        End Get
    End Property

    Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Requery
        Return mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function Find(ByVal vFind As String, Optional ByVal direction As Mellaria.SAF.SAFTypeLibNET.SAFFindDirectionEnum = Mellaria.SAF.SAFTypeLibNET.SAFFindDirectionEnum.SAFFindDirectionEnumAny) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Find
        Return mData.Find(vFind, direction)
    End Function

    Private Function ChangeStructure(ByVal newFields As Mellaria.SAF.SAFTypeLibNET.ISAFFields) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.ChangeStructure
        Return mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property LinkProperty() As Mellaria.SAF.SAFTypeLibNET.ISAFProperty Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.LinkProperty
        Get
            LinkProperty = mData.LinkProperty
        End Get
    End Property

    Private Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.GetRows
        Return mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    Private ReadOnly Property Fields() As Mellaria.SAF.SAFTypeLibNET.ISAFFields Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Fields
        Get
            Return mData.Fields
        End Get
    End Property

    ''' <summary>
    ''' Reads always go to the inner object. Writes take one of three routes, depending on the value
    ''' and on whether the name contains a dot.
    ''' </summary>
    Private Property Field(ByVal pIndex As String) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Field
        Get
            Field = mData.Field(pIndex)
        End Get
        Set(ByVal Value As Object)
            ' Object references, but not strings, go through the ordinary property assignment.
            ' Strings and other values go through let_Field, which keeps COM by-reference and
            ' by-value puts apart.
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Field(pIndex) = Value
            Else
                ' A dotted name such as "FRROLEREL.IDFRROLE" writes into a linked object. The dot
                ' is at position 10, so Left gives "FRROLEREL" and Mid gives "IDFRROLE". Only the
                ' first dot splits the name, and the rest goes to the linked object as it stands.
                If InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                    ' NoFire is switched on in the inner object before the nested write, and it is
                    ' not switched off again in this class.
                    mData.let_Attributes(SAFObjectAttributeEnumNoFire, True)
                    Dim ppos As Integer = InStr(1, pIndex, ".", CompareMethod.Binary)
                    ' The linked field must hold an ISAFObject. Any other value makes this
                    ' assignment fail.
                    Dim obj As Mellaria.SAF.SAFTypeLibNET.ISAFObject = mData.Field(Left(pIndex, ppos - 1))
                    obj.Field(Mid(pIndex, ppos + 1)) = Value
                Else
                    mData.let_Field(pIndex, Value)
                End If
            End If
        End Set
    End Property

    Private Property Order() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Order
        Get
            Order = mData.Order
        End Get
        Set(ByVal Value As String)
            mData.Order = Value
        End Set
    End Property

    Private Property Filter() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Filter
        Get
            Filter = mData.Filter
        End Get

        Set(ByVal Value As String)
            mData.Filter = Value
        End Set

    End Property

    Private Property Query() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Query
        Get
            Query = mData.Query
        End Get
        Set(ByVal Value As String)
            mData.Query = Value
        End Set
    End Property

    Private ReadOnly Property BOF() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.BOF
        Get
            Return mData.BOF
        End Get
    End Property

    Private ReadOnly Property EOF() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.EOF
        Get
            Return mData.EOF
        End Get
    End Property

    Private Property Bookmark() As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Bookmark
        Get
            Bookmark = mData.Bookmark
        End Get
        Set(ByVal Value As Object)
            mData.Bookmark = Value
        End Set
    End Property

    Private Property Attributes(ByVal index As SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Attributes
        Get
            ' Six attributes are answered here, and every other index is delegated to the inner
            ' object.
            Select Case index
                Case SAFObjectAttributeEnumClusterIndex
                    Dim params As ISAFParams
                    params = mSAFConnect.Parent.newISAFParams
                    ' ID is both the clustered and the primary index. The two named unique indexes
                    ' each cover one column, and Field_1 names that column.
                    SAFServFunctions.ParamsValue(params, "Clustered") = "ID"
                    SAFServFunctions.ParamsValue(params, "Primary") = "ID"
                    SAFServFunctions.ParamsValue(params, "U_FRRole_DXCODE", "Unique") = True
                    SAFServFunctions.ParamsValue(params, "U_FRRole_DXCODE", "Field_1") = "DXCODE"
                    SAFServFunctions.ParamsValue(params, "U_FRRole_CODE", "Unique") = True
                    SAFServFunctions.ParamsValue(params, "U_FRRole_CODE", "Field_1") = "CODE"

                    Attributes = params
                Case SAFObjectAttributeEnumRelations
                    ' Bounds of 2,2 give a 3-by-3 array. Each row holds a related object, its
                    ' column pointing back to this role, and a flag that is True only for
                    ' FRDescription.
                    Dim SAFRelations(2, 2) As Object
                    SAFRelations(0, 0) = "FRRoleRel"
                    SAFRelations(0, 1) = "IDFRROLE"
                    SAFRelations(0, 2) = False
                    SAFRelations(1, 0) = "FRCompanyTypeRel"
                    SAFRelations(1, 1) = "IDFRROLE"
                    SAFRelations(1, 2) = False
                    SAFRelations(2, 0) = "FRDescription"
                    SAFRelations(2, 1) = "IDFRROLE"
                    SAFRelations(2, 2) = True
                    Attributes = SAFRelations
                Case SAFObjectAttributeEnumLastErrCode
                    ' This returns this class's own message, not the inner object's, so it
                    ' reflects the last IsValid or Update failure here.
                    Attributes = mErrorDescription

                Case SAFObjectAttributeEnumDeferredDelete
                    Attributes = False
                Case SAFObjectAttributeEnumStateful
                    Attributes = False
                Case SAFObjectAttributeEnumAllowedOps
                    ' A fixed permission value that does not depend on the record or the
                    ' connection.
                    Attributes = 3104
                Case Else
                    Attributes = mData.Attributes(index)
            End Select
        End Get
        Set(ByVal Value As Object)
            ' The same reference-versus-value split as the Field setter. Every write is delegated,
            ' including LastErrCode, which is why Update sets both places.
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Attributes(index) = Value
            Else
                mData.let_Attributes(index, Value)
            End If
        End Set
    End Property

    Private Property Tag() As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Tag
        Get
            Return mData.Tag
        End Get
        Set(ByVal Value As Object)
            mData.Tag = Value
        End Set
    End Property

    Private Property SAFConnect() As Mellaria.SAF.SAFTypeLibNET.ISAFConnect Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.SAFConnect
        Get
            ' The getter returns the current connection, even after the setter has replaced it.
            SAFConnect = mSAFConnect
        End Get
        Set(ByVal Value As Mellaria.SAF.SAFTypeLibNET.ISAFConnect)
            mSAFConnect = Value
            ' The inner object is built only once. A later connection replaces mSAFConnect here,
            ' but the inner object keeps the connection it was given at creation.
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                ' Registers this wrapper as the inner object's parent before its fields are
                ' defined.
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                Call InitFields()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Parent is kept only in this class and is not passed to the inner object, whose own Parent is
    ''' this wrapper.
    ''' </summary>
    Private Property Parent() As Mellaria.SAF.SAFTypeLibNET.ISAFObject Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Parent
        Get
            Return mParent
        End Get
        Set(ByVal Value As Mellaria.SAF.SAFTypeLibNET.ISAFObject)
            mParent = Value
        End Set
    End Property

#End Region

    End Class
