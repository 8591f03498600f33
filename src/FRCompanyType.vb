' A COM-visible business object for company-type records that wraps an inner ISAFObject supplied
' by the connection. Almost every member passes straight through to that inner object. SAFConnect
' must be set first: it creates the inner object, makes this wrapper its Parent and builds the
' field schema. Only then can other members be used, because they all reach mData. Update adjusts
' DXCode, TS and SYS_FLAGS and rejects duplicates before saving. IsValid adds a required-Code
' check. Both write mErrorDescription, which the errors attribute reads back.
Option Compare Text
Option Explicit
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' ClassInterfaceType.None means COM exposes no generated class interface, so COM clients bind
''' through ISAFObject as the default interface and create the class late-bound by this ProgId.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
 System.Runtime.InteropServices.ProgId("FRCompanyType_NET.FRCompanyType"), _
 System.Runtime.InteropServices.ComVisible(True), _
 System.Runtime.InteropServices.ComDefaultInterface(GetType(ISAFObject))> _
Public Class FRCompanyType
    Implements ISAFObject

    ''' <summary>
    ''' Assigned through the SAFConnect property. It also supplies the translator, the params
    ''' factory and user options used in IsValid, Execute, Update and Attributes.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Holds the records, fields and query. It stays Nothing until SAFConnect is set, so calling
    ''' other members earlier raises a NullReferenceException.
    ''' </summary>
    Private mData As ISAFObject
    Private mParent As ISAFObject
    ''' <summary>
    ''' Keeps the last validation or uniqueness message until it is overwritten. It is returned by
    ''' Attributes(SAF_ATTR_OBJ_ERRORS).
    ''' </summary>
    Private mErrorDescription As String = ""

    Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.IsValid
        Get
            ' The inner object's own checks run first. Its error text is copied here because the
            ' errors attribute returns only mErrorDescription.
            If Not mData.IsValid Then
                mErrorDescription = CStr(mData.Attributes(ISAFObjectAttributeEnum.SAF_ATTR_OBJ_ERRORS)) 'Deberia incluirlo el IsValid (lo ha de hacer el nucleo)
                Return False
            End If
            ' With no current record there is nothing to check, so the object counts as valid.
            If mData.EOF Then Return True

            ' OrElse keeps CStr from running on DBNull, which would throw. A null or empty Code
            ' fails, and the message is the translated field name followed by the translated error
            ' text.
            If (IsDBNull(mData.Field("Code")) OrElse CStr(mData.Field("Code")) = "") Then
                mErrorDescription = mSAFConnect.Parent.Translate("Code", SAFLanguageEnum.SAF_LANG_OBJECT, SAFLanguageEnum.SAF_LANG_PRESENTATION) & mSAFConnect.Parent.Translate("Err_MustHaveAValue", SAFLanguageEnum.SAF_LANG_OBJECT, SAFLanguageEnum.SAF_LANG_PRESENTATION)
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' When params is omitted, a new params object is created and returned to the caller through
    ''' ByRef. A non-zero pID is stored under "ID"/"1", so Execute("X", Nothing, 42) sends params
    ''' with ID 42. When params is supplied, pID is ignored, and the inner Execute always receives
    ''' 0.
    ''' </summary>
    Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            If pID <> 0 Then
                ParamsValue(params, "ID", "1") = pID
            End If
        End If

        ISAFObject_Execute = mData.Execute(name, params, 0)
    End Function

    ''' <summary>
    ''' Rebuilds the schema from scratch, so the field order is the order of the Add calls. It runs
    ''' once, when SAFConnect first creates mData.
    ''' </summary>
    Private Sub InitFields()
        Dim mF As ISAFFields
        Dim mFF As ISAFField


        mF = mData.Fields
        mF.Clear()

        'ID (Entero)
        '--------------------------------
        mFF = mF.newField
        ' The key column is marked system and not editable, with an ordered index. Attributes
        ' reports this same column as the clustered and primary index.
        With mFF
            .Name = "ID"
            .FType = SAFDataType.SAF_INT
            .Attributes(ISAFFieldAttributeEnum.SAF_ATTR_FLD_SYSTEM) = True
            .Attributes(ISAFFieldAttributeEnum.SAF_ATTR_FLD_NOEDIT) = True
            .IndexType = IndexTypeEnum.SAF_ORDERED_INDEX
        End With
        mF.Add(mFF)

        'SYS_FLAGS    Indicadores del sistema
        '--------------------------------
        mFF = mF.newField
        With mFF
            .Name = "SYS_FLAGS"
            .FType = SAFDataType.SAF_NUMERIC
            .Attributes(ISAFFieldAttributeEnum.SAF_ATTR_FLD_NOEDIT) = True
        End With
        mF.Add(mFF)

        'RECORD_STATE (Activo/No Activo)
        '--------------------------------
        mFF = mF.newField
        ' A single character holds the active or inactive state.
        With mFF
            .Name = "RECORD_STATE"
            .FType = SAFDataType.SAF_TEXT
            .Size = 1
            .Attributes(ISAFFieldAttributeEnum.SAF_ATTR_FLD_VALID) = True
        End With
        mF.Add(mFF)

        'TS - (Timestamp)
        '--------------------------------
        mFF = mF.newField
        With mFF
            .Name = "TS"
            .FType = SAFDataType.SAF_DATETIME
            .Attributes(ISAFFieldAttributeEnum.SAF_ATTR_FLD_NOEDIT) = True
        End With
        mF.Add(mFF)

        'SAFINDEX
        '--------------------------------
        mFF = mF.newField
        With mFF
            .Name = "SAFINDEX"
            .FType = SAFDataType.SAF_TEXT
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.SAF_ATTR_FLD_REQUIREDFIELD) = True
            .Attributes(ISAFFieldAttributeEnum.SAF_ATTR_FLD_NOEDIT) = True
        End With
        mF.Add(mFF)

        'NAME - Descripción
        '-----------------------
        mFF = mF.newField
        With mFF
            .Name = "NAME"
            .FType = SAFDataType.SAF_TEXT
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.SAF_ATTR_FLD_REQUIREDFIELD) = True
            .Attributes(ISAFFieldAttributeEnum.SAF_ATTR_FLD_VALID) = True
        End With
        mF.Add(mFF)
        '
        'DXCODE - Código
        '---------------------------------------------------
        mFF = mF.newField
        ' Uniqueness here matches the U_FRCompanyType_DXCODE index reported by Attributes. Update
        ' generates a value when the field is empty.
        With mFF
            .Name = "DXCODE"
            .FType = SAFDataType.SAF_TEXT
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.SAF_ATTR_FLD_REQUIREDFIELD) = True
            .Attributes(ISAFFieldAttributeEnum.SAF_ATTR_FLD_VALID) = True

            .IndexType = IndexTypeEnum.SAF_UNIQUE_INDEX
        End With
        mF.Add(mFF)
        '
        'Codigo (Código AEAT)
        '--------------------------------
        mFF = mF.newField
        ' This unique index corresponds to U_FRCompanyType_CODE, and IsValid also rejects an empty
        ' value.
        With mFF
            .Name = "CODE"
            .FType = SAFDataType.SAF_TEXT
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.SAF_ATTR_FLD_REQUIREDFIELD) = True
            .Attributes(ISAFFieldAttributeEnum.SAF_ATTR_FLD_VALID) = True
            .IndexType = IndexTypeEnum.SAF_UNIQUE_INDEX
        End With
        mF.Add(mFF)

        'FRCompanyTypeRel (Referencias)
        '--------------------------------
        mFF = mF.newField
        ' A relation field pointing to FRCOMPANYTYPEREL rows. LinkProperty pairs the child column
        ' IDFRCOMPANYTYPE with this object's ID, the same column named in LinkQuery.
        With mFF
            .Name = "FRCOMPANYTYPEREL"
            .FType = SAFDataType.SAF_REL
            .LinkObject = "FRCOMPANYTYPEREL"
            .LinkAttributes = LinkAttributeEnum.SAF_RELLINK_RELATED Or LinkAttributeEnum.SAF_RELLINK_FIXED_RELATOR Or LinkAttributeEnum.SAF_RELLINK_CARDINAL Or LinkAttributeEnum.SAF_RELLINK_CONST_RELATOR ' configuramos para que actualiza sus hijos sin query de hijos + que tenga relator constante
            .LinkQuery = "IDFRCOMPANYTYPE=<?>"
            With .LinkProperty
                .Name = "IDFRCOMPANYTYPE"
                .Value = "ID"
            End With
        End With
        mF.Add(mFF)

        ' The query is set after the fields are added, so the inner object reads every column of
        ' FRCOMPANYTYPE by default. Assigning Query later replaces it.
        mData.Query = "SELECT * FROM FRCOMPANYTYPE" 'Por defecto la query se pone en la de update
    End Sub

    Private ReadOnly Property ISAFObject_SAFType() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.SAFType
        Get
            ' This fixed type name does not depend on the data.
            ISAFObject_SAFType = "FRCompanyType"
        End Get
    End Property

    Private Function ISAFObject_Init() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Init
        ISAFObject_Init = mData.Init()
    End Function

    Private Function ISAFObject_AddNew() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.AddNew
        ISAFObject_AddNew = mData.AddNew()

    End Function

    ''' <summary>
    ''' The order matters: DXCode, TS and SYS_FLAGS are filled in first, so the uniqueness check
    ''' sees final values, and only then does the inner Update save.
    ''' </summary>
    Private Function ISAFObject_Update() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Update
        Dim mUniqueError As String

        'Gestiona el valor del DXCODE
        If IsDBNull(mData.Field("DXCode")) OrElse CStr(mData.Field("DXCode")) = "" Then
            ' An empty DXCode is always generated, even when the user option below is on.
            mData.Field("DXCode") = GetDXCode(mData, "") 'Ya genera el codigo automático del nuevo registro
        Else
            ' The GDocument/UpdateRegisterXML global option defaults to False. When it is on, an
            ' existing DXCode is overwritten with Code on every save.
            If mSAFConnect.GetUserOption(SAFUserOptionsEnum.SAF_UO_GLOBAL, "GDocument", "UpdateRegisterXML", 0, False) Then
                mData.Field("DXCode") = mData.Field("Code")
            End If
        End If
        ' The save time is stamped in local time.
        mData.Field("TS") = Now

        ' x And (x Xor A) equals x And Not A, so only the archive bit is cleared. For a flag value
        ' of 4, SYS_FLAGS 6 gives 6 Xor 4 = 2, then 6 And 2 = 2.
        mData.let_Field("SYS_FLAGS", CInt(mData.Field("SYS_FLAGS")) And (CInt(mData.Field("SYS_FLAGS")) Xor SAFSysFlagsEnum.SAF_SYSFLAG_ARCHIVE))
        ' An empty string means no conflict was found.
        mUniqueError = CheckUniqueFields(mData)
        If mUniqueError <> "" Then
            ' Cancelling discards the pending edit, including the DXCode and TS set above. The
            ' message is stored both here and in the inner object, and False is returned without
            ' saving.
            ISAFObject_CancelUpdate()
            mData.Attributes(ISAFObjectAttributeEnum.SAF_ATTR_OBJ_VALID) = False
            mErrorDescription = mUniqueError
            mData.Attributes(ISAFObjectAttributeEnum.SAF_ATTR_OBJ_ERRORS) = mUniqueError
            Return False
        End If

        ISAFObject_Update = mData.Update()

    End Function

    Private Function ISAFObject_CancelUpdate() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.CancelUpdate
        ISAFObject_CancelUpdate = mData.CancelUpdate
    End Function

    Private Function ISAFObject_Delete() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Delete
        ISAFObject_Delete = mData.Delete()
    End Function

    ''' <summary>
    ''' Navigation, counting and requery pass straight to mData, so cursor position and BOF/EOF
    ''' state live only in the inner object.
    ''' </summary>
    Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Move
        ISAFObject_Move = mData.Move(off, start)
    End Function

    Private Function ISAFObject_FirstRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.FirstRec
        ISAFObject_FirstRec = mData.FirstRec()
    End Function

    Private Function ISAFObject_LastRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.LastRec
        ISAFObject_LastRec = mData.LastRec()
    End Function

    Private Function ISAFObject_PrevRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.PrevRec
        ISAFObject_PrevRec = mData.PrevRec
    End Function

    Private Function ISAFObject_NextRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.NextRec
        ISAFObject_NextRec = mData.NextRec()
    End Function

    Private ReadOnly Property ISAFObject_Count() As Integer Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Count
        Get
            ISAFObject_Count = mData.Count()
        End Get
    End Property

    ''' <summary>
    ''' The flags are forwarded unchanged, and their meaning is set entirely by the inner object.
    ''' </summary>
    Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Requery
        ISAFObject_Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFTypeLibNET.SAFFindDirectionEnum = 0) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Find
        ISAFObject_Find = mData.Find(vFind, direction)
    End Function

    Private Function ISAFObject_ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.ChangeStructure
        ISAFObject_ChangeStructure = mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property ISAFObject_LinkProperty() As ISAFProperty Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.LinkProperty
        Get
            ISAFObject_LinkProperty = mData.LinkProperty
        End Get
    End Property

    Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.GetRows
        ISAFObject_GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    Private ReadOnly Property ISAFObject_Fields() As ISAFFields Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Fields
        Get
            ISAFObject_Fields = mData.Fields
        End Get
    End Property

    ''' <summary>
    ''' The getter passes the whole name through, including any dot. The setter treats non-string
    ''' object references with a Set-style assignment. Strings and value types use let_Field, or go
    ''' to a member object when the name contains a dot.
    ''' </summary>
    Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Field
        Get
            ISAFObject_Field = mData.Field(pIndex)
        End Get
        Set(ByVal Value As Object)
            If IsReference(Value) AndAlso Not (TypeOf Value Is String) Then
                mData.Field(pIndex) = Value
            Else
                ' Only the first dot splits the name. For "REL.COL", InStr gives 4, so Left gives
                ' "REL" and Mid from 5 gives "COL". "A.B.C" goes to member A with field "B.C".
                If InStr(1, pIndex, ".") > 0 Then
                    ' Force-set-member is switched on in the inner object before the member's
                    ' field is written.
                    mData.let_Attributes(ISAFObjectAttributeEnum.SAF_ATTR_OBJ_FORCESETMEMBER, True)
                    Dim mPos As Integer = InStr(1, pIndex, ".")
                    Dim mObj As ISAFObject = mData.Field(Left(pIndex, mPos - 1))
                    mObj.Field(Mid(pIndex, (mPos + 1))) = Value
                Else
                    mData.let_Field(pIndex, Value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Order, Filter and Query only forward to mData. Setting Query here replaces the default
    ''' SELECT assigned in InitFields.
    ''' </summary>
    Private Property ISAFObject_Order() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Order
        Get
            ISAFObject_Order = mData.Order
        End Get
        Set(ByVal Value As String)
            mData.Order = Value
        End Set
    End Property

    Private Property ISAFObject_Filter() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Filter
        Get
            ISAFObject_Filter = mData.Filter
        End Get
        Set(ByVal Value As String)
            mData.Filter = Value
        End Set
    End Property

    Private Property ISAFObject_Query() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Query
        Get
            ISAFObject_Query = mData.Query
        End Get
        Set(ByVal Value As String)
            mData.Query = Value
        End Set
    End Property

    Private ReadOnly Property ISAFObject_BOF() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.BOF
        Get
            ISAFObject_BOF = mData.BOF
        End Get

    End Property

    Private ReadOnly Property ISAFObject_EOF() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.EOF
        Get
            ISAFObject_EOF = mData.EOF
        End Get
    End Property

    Private Property ISAFObject_Bookmark() As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.bookmark
        Get
            ISAFObject_Bookmark = mData.Bookmark
        End Get
        Set(ByVal Value As Object)
            mData.Bookmark = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter answers several attributes locally and sends the rest to mData. The setter never
    ''' intercepts, so writing ERRORS changes the inner object, not mErrorDescription.
    ''' </summary>
    Private Property ISAFObject_Attributes(ByVal index As SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements SAFTypeLibNET.ISAFObject.attributes
        Get
            Select Case index
                Case ISAFObjectAttributeEnum.SAF_ATTR_OBJ_CLUSTEREDINDEX
                    ' A fresh params object describes the physical indexes: clustered and primary
                    ' on ID, plus two one-field unique indexes on DXCODE and CODE.
                    Dim mPar As ISAFParams = mSAFConnect.Parent.newISAFParams

                    ParamsValue(mPar, "Clustered") = "ID"
                    ParamsValue(mPar, "Primary") = "ID"

                    ParamsValue(mPar, "U_FRCompanyType_DXCODE", "Unique") = True 'Marcamos el indice dxcode como unique
                    ParamsValue(mPar, "U_FRCompanyType_DXCODE", "Field_1") = "DXCODE"

                    ParamsValue(mPar, "U_FRCompanyType_CODE", "Unique") = True 'Marcamos el indice code como unique
                    ParamsValue(mPar, "U_FRCompanyType_CODE", "Field_1") = "CODE"

                    Return mPar
                Case ISAFObjectAttributeEnum.SAF_CUSTOM_9 ' relaciones que se duplican al duplicar el registro
                    ' The array has one row of three columns: related object name, foreign-key
                    ' column, and a False flag.
                    Dim mResult(0, 2) As Object
                    mResult(0, 0) = "FRCompanyTypeRel"
                    mResult(0, 1) = "IDFRCOMPANYTYPE"
                    mResult(0, 2) = False
                    Return mResult
                ' Only this wrapper's text is returned. Inner-object errors appear here only after
                ' IsValid has copied them.
                Case ISAFObjectAttributeEnum.SAF_ATTR_OBJ_ERRORS
                    'Aqui puede poner los errores adicionales, Selectividad, unique, etc....
                    Return mErrorDescription
                Case ISAFObjectAttributeEnum.SAF_ATTR_OBJ_ONLYSTORE
                    Return False
                Case ISAFObjectAttributeEnum.SAF_ATTR_OBJ_NOMANAGERERRORS
                    Return False 'True para gestionar los errores de dependencias
                Case ISAFObjectAttributeEnum.SAF_ATTR_OBJ_HELP_CONTEXT_ID
                    Return 3102
                Case Else
                    Return mData.Attributes(index)
            End Select
        End Get
        Set(ByVal Value As Object)
            ' The same Set-versus-Let split as the Field setter, based on whether Value is a
            ' non-string object reference.
            If IsReference(Value) AndAlso Not (TypeOf Value Is String) Then
                mData.Attributes(index) = Value
            Else
                mData.let_Attributes(index, Value)
            End If
        End Set
    End Property

    Private Property ISAFObject_Tag() As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Tag
        Get
            ISAFObject_Tag = mData.Tag
        End Get
        Set(ByVal Value As Object)
            mData.Tag = Value
        End Set
    End Property

    ''' <summary>
    ''' The inner object is created only on the first assignment. Later assignments change
    ''' mSAFConnect for translation, params and user options, while mData keeps the connection it
    ''' was first given.
    ''' </summary>
    Private Property ISAFObject_SAFConnect() As SAFTypeLibNET.ISAFConnect Implements SAFTypeLibNET.ISAFObject.SAFConnect
        Get
            Return mSAFConnect
        End Get
        Set(ByVal Value As SAFTypeLibNET.ISAFConnect)
            mSAFConnect = Value
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                ' The inner object gets this wrapper as its Parent and the same connection before
                ' the fields are built.
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If

        End Set
    End Property

    ''' <summary>
    ''' The value is only stored here and is not passed on to mData.
    ''' </summary>
    Private Property ISAFObject_Parent() As SAFTypeLibNET.ISAFObject Implements SAFTypeLibNET.ISAFObject.Parent
        Get
            Return mParent
        End Get
        Set(ByVal Value As SAFTypeLibNET.ISAFObject)
            mParent = Value

        End Set
    End Property


End Class
