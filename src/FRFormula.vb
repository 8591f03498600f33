' Exposes a FRFORMULA record type as a COM object by wrapping an inner ISAFObject held in mData
' and forwarding nearly every interface member to it. Setting SAFConnect must come first: it
' creates mData, points mData's Parent back at this object and builds the field list through
' InitFields, so any other member used before it fails on a Nothing mData. The class adds its own
' behaviour only in IsValid, Update, the Field and Attributes setters, and the few Attributes it
' answers itself. mErrorDescription is written by IsValid and Update and read back through the
' ValidateMessage attribute. Option Compare Text makes the string comparisons here
' case-insensitive, including the empty checks, InStr and Select Case.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' ClassInterfaceType.None stops a class interface from being generated, so COM clients reach this
''' class only through ISAFObject, which is also its default interface; the ProgId is the name
''' clients create it by.
''' </summary>
<ComDefaultInterface(GetType(Mellaria.SAF.SAFTypeLibNET.ISAFObject))> _
<ClassInterface(ClassInterfaceType.None)> _
<ProgId("FRFormula_NET.FRFormula")> _
<ComVisible(True)> _
Public Class FRFormula
    Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject

    ''' <summary>
    ''' Connection given through the SAFConnect setter; it supplies translations, new parameter
    ''' sets, user options and the inner object.
    ''' </summary>
    Private mSAFConnect As Mellaria.SAF.SAFTypeLibNET.ISAFConnect

    ''' <summary>
    ''' Inner object that does the real record work; it is created once, in the SAFConnect setter,
    ''' and stays Nothing until then.
    ''' </summary>
    Private mData As Mellaria.SAF.SAFTypeLibNET.ISAFObject

    ''' <summary>
    ''' Only stored and returned; the inner object's Parent is set to this wrapper instead.
    ''' </summary>
    Private mParent As Mellaria.SAF.SAFTypeLibNET.ISAFObject

    ''' <summary>
    ''' Holds the last failure message; a later successful IsValid or Update does not reset it, so
    ''' it keeps the old text until another failure overwrites it.
    ''' </summary>
    Private mErrorDescription As String = ""

    Private ReadOnly Property IsValid() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.IsValid
        Get
            ' The inner object's own checks run first, and its message is copied so that the
            ' ValidateMessage getter, which reads this field, reports it.
            If Not mData.IsValid Then
                mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.SAFAttr_ValidateMessage)
                Return False
            End If

            ' At EOF there is no current record, so the Code check below is skipped and validation
            ' passes.
            If mData.EOF Then Return True

            ' OrElse is needed because CStr on DBNull throws; the empty-string test runs only for
            ' a non-null value.
            If IsDBNull(mData.Field("Code")) OrElse CStr(mData.Field("Code")) = "" Then
                ' The message joins two translated strings directly, with no separator added here.
                mErrorDescription = mSAFConnect.Parent.Translate("Code") & mSAFConnect.Parent.Translate("Err_MustHaveAValue")
                Return False
            End If

            IsValid = True

        End Get
    End Property

    ''' <summary>
    ''' pParams is ByRef, so when the caller passes none, the newly created parameter set is handed
    ''' back to the caller as well.
    ''' </summary>
    Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef pParams As Mellaria.SAF.SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Execute
        If pParams Is Nothing Then
            pParams = mSAFConnect.Parent.newISAFParams
            ' pID is an Integer used as a condition, so any non-zero value is stored, under the
            ' key pair "ID" and "1"; with pID = 0 nothing is stored. This happens only when no
            ' parameters were passed in.
            If pID Then SAFServFunctions.ParamsValue(pParams, "ID", "1") = pID
        End If

        ' Only Case Else exists, so every name, whatever its case, goes to the inner Execute
        ' unchanged.
        Select Case name
            Case Else
                ISAFObject_Execute = mData.Execute(name, pParams)
        End Select
    End Function

    ''' <summary>
    ''' Defines the record layout on the inner object and then its query; it is called only from the
    ''' SAFConnect setter, after mData has its Parent and connection.
    ''' </summary>
    Private Sub InitFields()

        With mData.Fields
            ' Clear empties any fields the inner object already had, so the list below is the
            ' complete layout.
            .Clear()

            Dim field As Mellaria.SAF.SAFTypeLibNET.ISAFField

            ' ID is the primary key, matching the Primary and Clustered entries built for
            ' SAFAttr_CreateParams.
            field = .newField
            With field
                .Name = "ID"
                .FType = SAFDataType.SAFDataTypeID
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_PrimKey) = True
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_UserModifiable) = True
                .IndexType = IndexTypeEnum.IndexTypePrimary
            End With
            .Add(field)

            '========================================
            field = .newField
            With field
                .Name = "SYS_FLAGS"
                .FType = SAFDataType.SAFDataTypeShort
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_UserModifiable) = True
            End With
            .Add(field)

            '========================================
            field = .newField
            With field
                .Name = "RECORD_STATE"
                .FType = SAFDataType.SAFDataTypeString
                ' One-character, read-only state column.
                .Size = 1
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_Rdonly) = True
            End With
            .Add(field)

            '========================================
            field = .newField
            With field
                .Name = "TS"
                .FType = SAFDataType.SAFDataTypeDateTime
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_UserModifiable) = True
            End With
            .Add(field)

            '========================================
            field = .newField
            ' SAFINDEX is mandatory yet user-modifiable, unlike NAME, DXCODE and CODE, which are
            ' mandatory but read-only.
            With field
                .Name = "SAFINDEX"
                .FType = SAFDataType.SAFDataTypeString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_Mandatory) = True
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_UserModifiable) = True
            End With
            .Add(field)

            '========================================
            field = .newField
            With field
                .Name = "NAME"
                .FType = SAFDataType.SAFDataTypeString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_Mandatory) = True
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_Rdonly) = True
            End With
            .Add(field)

            '========================================
            field = .newField
            With field
                .Name = "FORMULA"
                ' FORMULA is a Variant column, so its stored value has no fixed type or size here.
                .FType = SAFDataType.SAFDataTypeVariant
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_Rdonly) = True
            End With
            .Add(field)

            '========================================
            field = .newField
            With field
                .Name = "DXCODE"
                .FType = SAFDataType.SAFDataTypeString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_Mandatory) = True
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_Rdonly) = True
                ' Unique DXCODE pairs with U_FRFormula_DXCODE in CreateParams; Update fills it
                ' when empty, so it is set before the uniqueness check runs.
                .IndexType = IndexTypeEnum.IndexTypeUnique
            End With
            .Add(field)

            '========================================
            field = .newField
            With field
                .Name = "CODE"
                .FType = SAFDataType.SAFDataTypeString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_Mandatory) = True
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_Rdonly) = True
                ' Unique CODE pairs with U_FRFormula_CODE; IsValid also requires it to be
                ' non-empty.
                .IndexType = IndexTypeEnum.IndexTypeUnique
            End With
            .Add(field)

            '========================================
            field = .newField
            With field
                ' The four hidden ID columns each carry a secondary index matching an I_FRFormula_
                ' entry in CreateParams, and each is named as the Value of the LinkProperty of one
                ' of the object fields below.
                .Name = "IDFRDESCRIPTIONCOL"
                .FType = SAFDataType.SAFDataTypeID
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_UserModifiable) = True
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_Hidden) = True
                .IndexType = IndexTypeEnum.IndexTypeSecondary
            End With
            .Add(field)

            '========================================
            field = .newField
            With field
                .Name = "IDFRDESCRIPTIONROW"
                .FType = SAFDataType.SAFDataTypeID
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_UserModifiable) = True
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_Hidden) = True
                .IndexType = IndexTypeEnum.IndexTypeSecondary
            End With
            .Add(field)

            '========================================
            field = .newField
            With field
                .Name = "IDFRDESCRIPTIONPERIOD"
                .FType = SAFDataType.SAFDataTypeID
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_UserModifiable) = True
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_Hidden) = True
                .IndexType = IndexTypeEnum.IndexTypeSecondary
            End With
            .Add(field)

            '========================================
            field = .newField
            With field
                .Name = "IDFRDESCRIPTION"
                .FType = SAFDataType.SAFDataTypeID
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_UserModifiable) = True
                .Attributes(ISAFFieldAttributeEnum.SAFAttr_Hidden) = True
                .IndexType = IndexTypeEnum.IndexTypeSecondary
            End With
            .Add(field)

            '========================================
            field = .newField
            ' Object field linked to FRDESCRIPTIONCOL: LinkProperty pairs the name ID with the
            ' local column IDFRDESCRIPTIONCOL, and LinkQuery holds an ID=<?> template with one
            ' placeholder. The other three object fields follow the same pattern, so renaming an
            ' ID column also means changing the Value here.
            With field
                .Name = "FRDESCRIPTIONCOL"
                .FType = SAFDataType.SAFDataTypeObject
                .LinkObject = "FRDESCRIPTIONCOL"
                .LinkAttributes = Mellaria.SAF.SAFTypeLibNET.LinkAttributeEnum.SAFAttr_LINKTOOBJECT
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRDESCRIPTIONCOL"
                End With
            End With
            .Add(field)

            '========================================
            field = .newField
            With field
                .Name = "FRDESCRIPTIONROW"
                .FType = SAFDataType.SAFDataTypeObject
                .LinkObject = "FRDESCRIPTIONROW"
                .LinkAttributes = Mellaria.SAF.SAFTypeLibNET.LinkAttributeEnum.SAFAttr_LINKTOOBJECT
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRDESCRIPTIONROW"
                End With
            End With
            .Add(field)

            '========================================
            field = .newField
            With field
                .Name = "FRDESCRIPTIONPERIOD"
                .FType = SAFDataType.SAFDataTypeObject
                .LinkObject = "FRDESCRIPTIONPERIOD"
                .LinkAttributes = Mellaria.SAF.SAFTypeLibNET.LinkAttributeEnum.SAFAttr_LINKTOOBJECT
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRDESCRIPTIONPERIOD"
                End With
            End With
            .Add(field)

            '========================================
            field = .newField
            With field
                .Name = "FRDESCRIPTION"
                .FType = SAFDataType.SAFDataTypeObject
                .LinkObject = "FRDESCRIPTION"
                .LinkAttributes = Mellaria.SAF.SAFTypeLibNET.LinkAttributeEnum.SAFAttr_LINKTOOBJECT
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDFRDESCRIPTION"
                End With
            End With
            .Add(field)
        End With

        ' The query is set after the fields are defined; assigning the Query property later
        ' replaces it.
        mData.Query = "SELECT * FROM FRFORMULA"
    End Sub

    Private ReadOnly Property SAFType() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.SAFType
        Get
            ' Fixed type name, independent of the data.
            SAFType = "FRFormula"
        End Get
    End Property


    Private Function ISAFObject_Init() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Init
        ISAFObject_Init = mData.Init
    End Function

    Private Function ISAFObject_AddNew() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.AddNew
        ISAFObject_AddNew = mData.AddNew
    End Function

    ''' <summary>
    ''' The steps run in a fixed order: settle DXCode, stamp TS, clear one flag bit, check
    ''' uniqueness, and only then save, so the values assigned here are included in the uniqueness
    ''' check.
    ''' </summary>
    Private Function ISAFObject_Update() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Update

        ' OrElse again keeps CStr away from DBNull; a missing DXCode is generated from the record.
        If (IsDBNull(mData.Field("DXCode")) OrElse CStr(mData.Field("DXCode")) = "") Then
            mData.Field("DXCode") = SAFServFunctions.GetDXCode(mData)
        Else
            ' The option is read at global level from the GDocument section, with default 0, so
            ' when it is not set an existing DXCode is left alone. When it is set, DXCode is
            ' overwritten with Code.
            If mSAFConnect.GetUserOption(SAFGetOptionLevel.SAFOptionLevel_Global, "GDocument", "UpdateRegisterXML", 0, False) Then
                mData.Field("DXCode") = mData.Field("Code")
            End If
        End If

        mData.Field("TS") = Now
        ' x And (x Xor F) clears only the F bit. Example with x = 5 and F = 4: 5 Xor 4 = 1, and 5
        ' And 1 = 1, so the bit is gone. With x = 1, which lacks the bit: 1 Xor 4 = 5, and 1 And 5
        ' = 1, unchanged. SYS_FLAGS must hold a number here, because CInt on DBNull throws.
        mData.let_Field("SYS_FLAGS", CInt(mData.Field("SYS_FLAGS")) And (CInt(mData.Field("SYS_FLAGS")) Xor Mellaria.SAF.SAFTypeLibNET.SystemFlagsEnum.SAFFlags_OBJECTDIRECTMODIFIED))

        Dim uniqueError As String

        ' An empty string means no unique field clashes.
        uniqueError = SAFServFunctions.CheckUniqueFields(mData)
        If uniqueError <> "" Then
            ' CancelUpdate discards the pending edits, including the DXCode and TS values just
            ' assigned. The message is then stored both here and on the inner object.
            Me.ISAFObject_CancelUpdate()
            mData.Attributes(ISAFObjectAttributeEnum.SAFAttr_AllowUnlockRecord) = False
            mErrorDescription = uniqueError
            mData.Attributes(ISAFObjectAttributeEnum.SAFAttr_ValidateMessage) = uniqueError
            ISAFObject_Update = False
            Exit Function
        Else
            ' The only path on which the record is actually saved.
            ISAFObject_Update = mData.Update()
        End If

    End Function

    ''' <summary>
    ''' This and the following record operations forward unchanged to mData, so their results and
    ''' cursor behaviour are those of the inner object.
    ''' </summary>
    Private Function ISAFObject_CancelUpdate() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.CancelUpdate
        ISAFObject_CancelUpdate = mData.CancelUpdate
    End Function

    Private Function ISAFObject_Delete() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Delete
        ISAFObject_Delete = mData.Delete
    End Function

    Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Move
        ISAFObject_Move = mData.Move(off, start)
    End Function

    Private Function ISAFObject_FirstRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.FirstRec
        ISAFObject_FirstRec = mData.FirstRec
    End Function

    Private Function ISAFObject_LastRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.LastRec
        ISAFObject_LastRec = mData.LastRec
    End Function


    Private Function ISAFObject_PrevRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.PrevRec
        ISAFObject_PrevRec = mData.PrevRec
    End Function

    Private Function ISAFObject_NextRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.NextRec
        ISAFObject_NextRec = mData.NextRec
    End Function


    Private ReadOnly Property ISAFObject_Count() As Integer Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Count
        Get
            ISAFObject_Count = mData.Count
        End Get
    End Property

    ''' <summary>
    ''' The optional defaults declared here are the values mData receives when the caller omits
    ''' them.
    ''' </summary>
    Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Requery
        ISAFObject_Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As Mellaria.SAF.SAFTypeLibNET.SAFFindDirectionEnum = Mellaria.SAF.SAFTypeLibNET.SAFFindDirectionEnum.SAFDirectionFirst) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Find
        ISAFObject_Find = mData.Find(vFind, direction)
    End Function

    Private Function ISAFObject_ChangeStructure(ByVal newFields As Mellaria.SAF.SAFTypeLibNET.ISAFFields) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.ChangeStructure
        ISAFObject_ChangeStructure = mData.ChangeStructure(newFields)
    End Function


    Private ReadOnly Property ISAFObject_LinkProperty() As Mellaria.SAF.SAFTypeLibNET.ISAFProperty Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.LinkProperty
        Get
            ISAFObject_LinkProperty = mData.LinkProperty
        End Get
    End Property


    ''' <summary>
    ''' A rows value of -1 is the declared default and is passed through as is.
    ''' </summary>
    Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.GetRows
        ISAFObject_GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
    End Function


    Private ReadOnly Property ISAFObject_Fields() As Mellaria.SAF.SAFTypeLibNET.ISAFFields Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Fields
        Get
            ISAFObject_Fields = mData.Fields
        End Get
    End Property

    Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Field
        Get
            ' Dotted names are handled only by the setter; reads go to mData as given.
            ISAFObject_Field = mData.Field(pIndex)
        End Get
        Set(ByVal Value As Object)
            ' A non-string object is assigned with a property set; strings and other values take
            ' the let_Field or dotted-path branch. A reference value with a dotted name therefore
            ' goes straight to mData.Field.
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Field(pIndex) = Value
            Else
                ' For a value, a dot splits at the first dot only. Example
                ' "FRDESCRIPTIONROW.NAME": p = 17, the object field is "FRDESCRIPTIONROW" and
                ' "NAME" is set on it. Anything after the first dot is passed whole to the linked
                ' object's Field.
                If InStr(1, pIndex, ".") > 0 Then
                    ' REQUERY is set on the inner object before the linked object is written.
                    mData.let_Attributes(ISAFObjectAttributeEnum.SAFAttr_REQUERY, True)
                    Dim p As Integer
                    p = InStr(1, pIndex, ".")
                    Dim obj As Mellaria.SAF.SAFTypeLibNET.ISAFObject
                    ' The part before the dot must name an object field such as FRDESCRIPTIONROW,
                    ' or this assignment to ISAFObject fails.
                    obj = mData.Field(Left(pIndex, p - 1))
                    obj.Field(Mid(pIndex, p + 1)) = Value
                    Exit Property
                Else
                    mData.let_Field(pIndex, Value)
                End If
            End If
        End Set
    End Property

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
            ' Replaces the query that InitFields set.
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

    Private Property ISAFObject_Bookmark() As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Bookmark
        Get
            ISAFObject_Bookmark = mData.Bookmark
        End Get
        Set(ByVal Value As Object)
            mData.Bookmark = Value
        End Set
    End Property

    Private Property ISAFObject_Attributes(ByVal index As Mellaria.SAF.SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Attributes
        Get
            ' Four attributes are answered here; every other index falls through to mData.
            Select Case index
                ' A new parameter set is built on each read. It makes ID the clustered and primary
                ' key, makes DXCODE and CODE unique, and lists the four hidden ID columns as plain
                ' indexes. These names must stay in step with the fields in InitFields.
                Case ISAFObjectAttributeEnum.SAFAttr_CreateParams
                    Dim mParams As ISAFParams
                    mParams = mSAFConnect.Parent.newISAFParams
                    SAFServFunctions.ParamsValue(mParams, "Clustered") = "ID"
                    SAFServFunctions.ParamsValue(mParams, "Primary") = "ID"
                    SAFServFunctions.ParamsValue(mParams, "U_FRFormula_DXCODE", "Unique") = True
                    SAFServFunctions.ParamsValue(mParams, "U_FRFormula_DXCODE", "Field_1") = "DXCODE"
                    SAFServFunctions.ParamsValue(mParams, "U_FRFormula_CODE", "Unique") = True
                    SAFServFunctions.ParamsValue(mParams, "U_FRFormula_CODE", "Field_1") = "CODE"
                    SAFServFunctions.ParamsValue(mParams, "I_FRFormula_IDFRDESCRIPTIONCOL", "Field_1") = "IDFRDESCRIPTIONCOL"
                    SAFServFunctions.ParamsValue(mParams, "I_FRFormula_IDFRDESCRIPTIONROW", "Field_1") = "IDFRDESCRIPTIONROW"
                    SAFServFunctions.ParamsValue(mParams, "I_FRFormula_IDFRDESCRIPTIONPERIOD", "Field_1") = "IDFRDESCRIPTIONPERIOD"
                    SAFServFunctions.ParamsValue(mParams, "I_FRFormula_IDFRDESCRIPTION", "Field_1") = "IDFRDESCRIPTION"

                    ISAFObject_Attributes = mParams
                    Exit Property
                ' Returns this wrapper's message, not the inner object's, so text set only on
                ' mData is not seen through this getter.
                Case ISAFObjectAttributeEnum.SAFAttr_ValidateMessage
                    ISAFObject_Attributes = mErrorDescription
                    Exit Property
                ' This attribute and ISCOMMONLINEOBJECT are always reported False, whatever mData
                ' holds.
                Case ISAFObjectAttributeEnum.SAFAttr_FORMDEFAULTLAYOUT
                    ISAFObject_Attributes = False
                    Exit Property
                Case ISAFObjectAttributeEnum.SAFObjAttr_ISCOMMONLINEOBJECT
                    ISAFObject_Attributes = False
                    Exit Property
            End Select

            ISAFObject_Attributes = mData.Attributes(index)
        End Get
        Set(ByVal Value As Object)
            ' The setter has the same set/let split as Field and no special cases, so every index
            ' is written to mData; for example, ValidateMessage written this way is not returned
            ' by the getter above.
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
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

    Private Property ISAFObject_SAFConnect() As Mellaria.SAF.SAFTypeLibNET.ISAFConnect Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.SAFConnect
        Get
            ISAFObject_SAFConnect = mSAFConnect
        End Get
        Set(ByVal Value As Mellaria.SAF.SAFTypeLibNET.ISAFConnect)
            ' Every call replaces the stored connection, but only the first one creates mData.
            ' Later calls leave mData with the connection it was given first.
            mSAFConnect = Value
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                ' Parent and SAFConnect go to the inner object before InitFields runs, so the
                ' fields are built on a connected object.
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                Call InitFields()
            End If
        End Set
    End Property

    Private Property ISAFObject_Parent() As Mellaria.SAF.SAFTypeLibNET.ISAFObject Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Parent
        Get
            ISAFObject_Parent = mParent
        End Get
        Set(ByVal Value As Mellaria.SAF.SAFTypeLibNET.ISAFObject)
            ' Only stored for the getter; nothing else in the class reads it.
            mParent = Value
        End Set
    End Property

End Class
