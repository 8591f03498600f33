' Implements the "FRDescription" business object as a COM-visible wrapper around an inner
' ISAFObject obtained from the connection, and forwards most ISAFObject members to that inner
' object unchanged. The SAFConnect setter must be called first. Its first call creates the inner
' object, makes this wrapper its Parent, and builds the column list and base query through
' InitFields. Until then mData is Nothing and every other member fails. Init, IsValid, Update,
' Execute, Field and Attributes add the type's own behaviour: default ordering, a required Code,
' DXCode and timestamp upkeep, dotted writes into linked objects, and index and rule descriptions.
' mErrorDescription is the only state shared between members: IsValid writes it and the
' SAF_ERRORDESCRIPTION attribute reads it back.
Option Compare Text
Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' ClassInterfaceType.None together with ComDefaultInterface means COM clients see only ISAFObject
''' and no generated class interface. The ProgId is the name used to create the object late-bound.
''' </summary>
<ClassInterface(ClassInterfaceType.None)> _
<ComVisible(True)> _
<ComDefaultInterface(GetType(SAFTypeLibNET.ISAFObject))> _
<ProgId("FRDescription_NET.FRDescription")> _
Public Class FRDescription
	Implements SAFTypeLibNET.ISAFObject

	''' <summary>
	''' The connection set through the SAFConnect property. It is used for translations, new
	''' parameter sets and user options, and it also serves as the source of the inner object.
	''' </summary>
	Private mSAFConnect As SAFTypeLibNET.ISAFConnect

	' Data members
	Private mData As SAFTypeLibNET.ISAFObject
	''' <summary>
	''' Kept only for the Parent property. The inner object's Parent is this wrapper, not this
	''' value.
	''' </summary>
	Private mParent As SAFTypeLibNET.ISAFObject
	''' <summary>
	''' Written only on the failure paths of IsValid and never reset when validation passes, so it
	''' holds the text of the most recent failure.
	''' </summary>
	Private mErrorDescription As String = ""

	''' <summary>
	''' Sets a default order only when none is set, so that the inner Init loads the rows with it.
	''' The LastRec/FirstRec calls leave the cursor on the first row. Their results are discarded,
	''' so only the inner Init result is returned.
	''' </summary>
	Private Function ISAFObject_Init() As Boolean Implements SAFTypeLibNET.ISAFObject.Init
		' Because of Option Compare Text and VB string rules, this is also true when Order returns
		' Nothing.
		If mData.Order = "" Then
			'Do not modify this line!!!
			mData.Order = "SortNo, ID"
		End If
		Dim lRet As Boolean = mData.Init
		mData.LastRec()
		mData.FirstRec()
		Return lRet
	End Function

	''' <summary>
	''' The order of the checks matters. Inner validation runs first and its error text is copied,
	''' an empty cursor (EOF) counts as valid because there is no row to check, and only then is
	''' Code required.
	''' </summary>
	Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements SAFTypeLibNET.ISAFObject.IsValid
		Get

			If Not mData.IsValid Then
				mErrorDescription = mData.Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.SAF_ERRORDESCRIPTION)
				Return False
			End If

			If mData.EOF Then Return True

			' OrElse keeps CStr from running on DBNull, which would throw instead of reporting the
			' missing value.
			If IsDBNull(mData.Field("Code")) OrElse CStr(mData.Field("Code")) = "" Then
				' The message is the translated field label followed directly by the translated
				' "must have a value" text, with no separator added here.
				mErrorDescription = mSAFConnect.Parent.Translate("Code", SAFTypeLibNET.SAFLanguageEnum.SL_ACTIVE, SAFTypeLibNET.SAFLanguageEnum.SL_CONNECT) & mSAFConnect.Parent.Translate("Err_MustHaveAValue", SAFTypeLibNET.SAFLanguageEnum.SL_ACTIVE, SAFTypeLibNET.SAFLanguageEnum.SL_CONNECT)
				Return False
			End If

			'Do not modify this line!!!
			Return True

		End Get
	End Property

	''' <summary>
	''' When the caller passes no params, a new set is created. Because params is ByRef, the
	''' caller's variable receives it. pID is stored only in that case and only when it is non-zero,
	''' and it is ignored when params is supplied. For example, Execute("X", Nothing, 42) builds
	''' params with ID = 42 and calls mData.Execute("X", params, 0).
	''' </summary>
	Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef params As SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements SAFTypeLibNET.ISAFObject.Execute
		If params Is Nothing Then
			params = mSAFConnect.Parent.newISAFParams()
			If pID <> 0 Then
				ServFunctions.SAFServFunctions.ParamsValue(params, "ID", "1") = pID
			End If
		End If
		' Every name currently reaches Case Else and goes to the inner object. Type-specific
		' commands would need their own Case before it.
		Select Case name
			Case Else
				Return mData.Execute(name, params, 0)
		End Select
	End Function

	''' <summary>
	''' Rebuilds the inner object's column list from scratch and sets the base query. The SAFConnect
	''' setter calls it once, right after the inner object is created, and nothing else in this
	''' class calls it.
	''' </summary>
	Private Sub InitFields()
		Dim lFields As SAFTypeLibNET.ISAFFields
		Dim lField As SAFTypeLibNET.ISAFField

		lFields = mData.Fields
		lFields.Clear()

		' ID is the integer key and the clustered index. This matches the "Clustered" and
		' "Primary" entries that the SAF_CLUSTEREDFIELD attribute reports.
		lField = lFields.newField()
		With lField
			.Name = "ID"
			.FType = SAFTypeLibNET.SAFDataType.SAF_INTEGER
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ISPROPNAME) = True
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ISKEY) = True
			.IndexType = SAFTypeLibNET.IndexTypeEnum.Clustered
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "SYS_FLAGS"
			.FType = SAFTypeLibNET.SAFDataType.SAF_BIT
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ISKEY) = True
		End With
		lFields.Add(lField)

		lField = lFields.newField()
		With lField
			.Name = "VALIDTO"
			.FType = SAFTypeLibNET.SAFDataType.SAF_INTEGER
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ALLOWNULL) = True
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "VALIDFROM"
			.FType = SAFTypeLibNET.SAFDataType.SAF_INTEGER
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ALLOWNULL) = True
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "TS"
			.FType = SAFTypeLibNET.SAFDataType.SAF_DATETIME
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ISKEY) = True
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "SORTNO"
			.FType = SAFTypeLibNET.SAFDataType.SAF_INTEGER
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ALLOWNULL) = True
		End With
		lFields.Add(lField)

		lField = lFields.newField()
		With lField
			.Name = "SAFINDEX"
			.FType = SAFTypeLibNET.SAFDataType.SAF_STRING
			.Size = 127
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ISMANUAL) = True
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ISKEY) = True
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "NAME"
			.FType = SAFTypeLibNET.SAFDataType.SAF_STRING
			.Size = 127
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ISMANUAL) = True
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ALLOWNULL) = True
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "INVERTED"
			.FType = SAFTypeLibNET.SAFDataType.SAF_BOOLEAN
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ALLOWNULL) = True
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "INCLUDE"
			.FType = SAFTypeLibNET.SAFDataType.SAF_BOOLEAN
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ALLOWNULL) = True
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "EMPTYMODE"
			.FType = SAFTypeLibNET.SAFDataType.SAF_STRING
			.Size = 127
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ISMANUAL) = True
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ALLOWNULL) = True
		End With
		lFields.Add(lField)

		' DXCODE and CODE each get a unique index, mirrored by U_FRDescription_DXCODE and
		' U_FRDescription_CODE in SAF_CLUSTEREDFIELD. Update fills DXCODE when it is empty.
		lField = lFields.newField()
		With lField
			.Name = "DXCODE"
			.FType = SAFTypeLibNET.SAFDataType.SAF_STRING
			.Size = 255
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ALLOWNULL) = True
			.IndexType = SAFTypeLibNET.IndexTypeEnum.Unique
		End With
		lFields.Add(lField)

		lField = lFields.newField()
		With lField
			.Name = "CODE"
			.FType = SAFTypeLibNET.SAFDataType.SAF_STRING
			.Size = 255
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ALLOWNULL) = True
			.IndexType = SAFTypeLibNET.IndexTypeEnum.Unique
		End With
		lFields.Add(lField)

		' This and the next two integer columns are foreign keys with manually managed indexes.
		' They match the I_FRDescription_* entries in SAF_CLUSTEREDFIELD and feed the lookup links
		' declared below.
		lField = lFields.newField()
		With lField
			.Name = "IDFRROLE"
			.FType = SAFTypeLibNET.SAFDataType.SAF_INTEGER
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ISKEY) = True
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ISNULLABLE) = True
			.IndexType = SAFTypeLibNET.IndexTypeEnum.Manual
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "IDBQSTATEMENT"
			.FType = SAFTypeLibNET.SAFDataType.SAF_INTEGER
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ISKEY) = True
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ISNULLABLE) = True
			.IndexType = SAFTypeLibNET.IndexTypeEnum.Manual
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "IDFRTAXONOMYPERIOD"
			.FType = SAFTypeLibNET.SAFDataType.SAF_INTEGER
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ISKEY) = True
			.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAF_ISNULLABLE) = True
			.IndexType = SAFTypeLibNET.IndexTypeEnum.Manual
		End With
		lFields.Add(lField)

		' This is the first of four child collections. LinkQuery's <?> is filled from this row's
		' ID, because LinkProperty maps the child's IDFRDESCRIPTION to "ID". The flags are
		' combined with +, which equals Or only while the three flags share no bits.
		lField = lFields.newField()
		With lField
			.Name = "FRDESCRIPTIONCOL"
			.FType = SAFTypeLibNET.SAFDataType.SAF_LINKEDOBJECT
			.LinkObject = "FRDESCRIPTIONCOL"
			.LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAF_LA_SAVE + SAFTypeLibNET.LinkAttributeEnum.SAF_LA_REQUERY + SAFTypeLibNET.LinkAttributeEnum.SAF_LA_DELETE
			.LinkQuery = "IDFRDESCRIPTION=<?>"
			With .LinkProperty
				.Name = "IDFRDESCRIPTION"
				.Value = "ID"
			End With
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "FRDESCRIPTIONROW"
			.FType = SAFTypeLibNET.SAFDataType.SAF_LINKEDOBJECT
			.LinkObject = "FRDESCRIPTIONROW"
			.LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAF_LA_SAVE + SAFTypeLibNET.LinkAttributeEnum.SAF_LA_REQUERY + SAFTypeLibNET.LinkAttributeEnum.SAF_LA_DELETE
			.LinkQuery = "IDFRDESCRIPTION=<?>"
			With .LinkProperty
				.Name = "IDFRDESCRIPTION"
				.Value = "ID"
			End With
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "FRDESCRIPTIONPERIOD"
			.FType = SAFTypeLibNET.SAFDataType.SAF_LINKEDOBJECT
			.LinkObject = "FRDESCRIPTIONPERIOD"
			.LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAF_LA_SAVE + SAFTypeLibNET.LinkAttributeEnum.SAF_LA_REQUERY + SAFTypeLibNET.LinkAttributeEnum.SAF_LA_DELETE
			.LinkQuery = "IDFRDESCRIPTION=<?>"
			With .LinkProperty
				.Name = "IDFRDESCRIPTION"
				.Value = "ID"
			End With
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "FQDESCROW"
			.FType = SAFTypeLibNET.SAFDataType.SAF_LINKEDOBJECT
			.LinkObject = "FQDESCROW"
			.LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAF_LA_SAVE + SAFTypeLibNET.LinkAttributeEnum.SAF_LA_REQUERY + SAFTypeLibNET.LinkAttributeEnum.SAF_LA_DELETE
			.LinkQuery = "IDFRDESCRIPTION=<?>"
			With .LinkProperty
				.Name = "IDFRDESCRIPTION"
				.Value = "ID"
			End With
		End With
		lFields.Add(lField)
		' Lookup links run the other way from the child collections. The linked row is fetched by
		' ID = this row's IDFRROLE. Only auto-requery is set, so this object declares no save or
		' delete through the link.
		lField = lFields.newField()
		With lField
			.Name = "FRROLE"
			.FType = SAFTypeLibNET.SAFDataType.SAF_LINKEDOBJECT
			.LinkObject = "FRROLE"
			.LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAF_LA_AUTOREQUERY
			.LinkQuery = "ID=<?>"
			With .LinkProperty
				.Name = "ID"
				.Value = "IDFRROLE"
			End With
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "BQSTATEMENT"
			.FType = SAFTypeLibNET.SAFDataType.SAF_LINKEDOBJECT
			.LinkObject = "BQSTATEMENT"
			.LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAF_LA_AUTOREQUERY
			.LinkQuery = "ID=<?>"
			With .LinkProperty
				.Name = "ID"
				.Value = "IDBQSTATEMENT"
			End With
		End With
		lFields.Add(lField)
		lField = lFields.newField()
		With lField
			.Name = "FRTAXONOMYPERIOD"
			.FType = SAFTypeLibNET.SAFDataType.SAF_LINKEDOBJECT
			.LinkObject = "FRTAXONOMYPERIOD"
			.LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAF_LA_AUTOREQUERY
			.LinkQuery = "ID=<?>"
			With .LinkProperty
				.Name = "ID"
				.Value = "IDFRTAXONOMYPERIOD"
			End With
		End With
		lFields.Add(lField)

		' Loads all columns. The row order comes from Order, which Init defaults.
		mData.Query = "SELECT * FROM FRDESCRIPTION"

	End Sub

	''' <summary>
	''' A fixed type name. The same name is used in the index names built in SAF_CLUSTEREDFIELD.
	''' </summary>
	Private ReadOnly Property ISAFObject_SAFType() As String Implements SAFTypeLibNET.ISAFObject.SAFType
		Get
			Return "FRDescription"
		End Get
	End Property

	Private Function ISAFObject_AddNew() As Boolean Implements SAFTypeLibNET.ISAFObject.AddNew
		'Do not modify this line!!!
		Return mData.AddNew()
	End Function

	''' <summary>
	''' Runs three steps before saving: it sets DXCode, stamps TS with the local time, and clears
	''' the archive bit in SYS_FLAGS. Only then does it call the inner Update, whose result is
	''' returned.
	''' </summary>
	Private Function ISAFObject_Update() As Boolean Implements SAFTypeLibNET.ISAFObject.Update
		' An empty or null DXCode is generated by GetDXCode. Otherwise, when the global user
		' option GDocument/UpdateRegisterXML is true (default false), DXCode is overwritten with
		' Code. With the option off, an existing DXCode stays as it is.
		If IsDBNull(mData.Field("DXCode")) OrElse CStr(mData.Field("DXCode")) = "" Then
			mData.Field("DXCode") = ServFunctions.SAFServFunctions.GetDXCode(mData, "")
		ElseIf mSAFConnect.GetUserOption(SAFTypeLibNET.SAFUserOptionsEnum.SAF_UO_GLOBAL, "GDocument", "UpdateRegisterXML", 0, False) Then
			mData.Field("DXCode") = mData.Field("Code")
		End If
		' Every save stamps TS, including saves where no other field changed.
		mData.Field("TS") = Now
		' Clears only the archive bit, &H100, of SYS_FLAGS and keeps every other bit. If the bit is
		' set, &H105 Xor &H100 = &H005, and &H105 And &H005 = &H005. If it is already clear, &H005
		' Xor &H100 = &H105, and &H005 And &H105 = &H005, so the value is unchanged.
		mData.let_Field("SYS_FLAGS", CInt(mData.Field("SYS_FLAGS")) And (CInt(mData.Field("SYS_FLAGS")) Xor SAFTypeLibNET.SAFSysFlagsEnum.SAF_SYSFLAG_ARCHIVE))
		Return mData.Update
	End Function

	''' <summary>
	''' The members from here through Requery, Find, ChangeStructure and GetRows forward directly to
	''' the inner object and add no checks.
	''' </summary>
	Private Function ISAFObject_CancelUpdate() As Boolean Implements SAFTypeLibNET.ISAFObject.CancelUpdate
		Return mData.CancelUpdate
	End Function

	Private Function ISAFObject_Delete() As Boolean Implements SAFTypeLibNET.ISAFObject.Delete
		Return mData.Delete
	End Function

	Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements SAFTypeLibNET.ISAFObject.Move
		Return mData.Move(off, start)
	End Function

	Private Function ISAFObject_FirstRec() As Boolean Implements SAFTypeLibNET.ISAFObject.FirstRec
		Return mData.FirstRec()
	End Function

	Private Function ISAFObject_LastRec() As Boolean Implements SAFTypeLibNET.ISAFObject.LastRec
		Return mData.LastRec()
	End Function

	Private Function ISAFObject_PrevRec() As Boolean Implements SAFTypeLibNET.ISAFObject.PrevRec
		Return mData.PrevRec()
	End Function

	Private Function ISAFObject_NextRec() As Boolean Implements SAFTypeLibNET.ISAFObject.NextRec
		Return mData.NextRec()
	End Function

	Private ReadOnly Property ISAFObject_Count() As Integer Implements SAFTypeLibNET.ISAFObject.Count
		Get
			Return mData.Count
		End Get
	End Property

	Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements SAFTypeLibNET.ISAFObject.Requery
		Return mData.Requery(memberQuery, deep, localQuery)
	End Function

	Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFTypeLibNET.SAFFindDirectionEnum = SAFTypeLibNET.SAFFindDirectionEnum.SF_FIRST) As Boolean Implements SAFTypeLibNET.ISAFObject.Find
		Return mData.Find(vFind, direction)
	End Function

	Private Function ISAFObject_ChangeStructure(ByVal newFields As SAFTypeLibNET.ISAFFields) As Boolean Implements SAFTypeLibNET.ISAFObject.ChangeStructure
		Return mData.ChangeStructure(newFields)
	End Function

	Private ReadOnly Property ISAFObject_LinkProperty() As SAFTypeLibNET.ISAFProperty Implements SAFTypeLibNET.ISAFObject.LinkProperty
		Get
			Return mData.LinkProperty
		End Get
	End Property

	Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements SAFTypeLibNET.ISAFObject.GetRows
		Return mData.GetRows(rows, start, fields, includeBookmarks)
	End Function

	Private ReadOnly Property ISAFObject_Fields() As SAFTypeLibNET.ISAFFields Implements SAFTypeLibNET.ISAFObject.Fields
		Get
			Return mData.Fields
		End Get
	End Property

	''' <summary>
	''' The setter routes by value kind. Non-string objects are assigned as references. Strings and
	''' value types go through let_Field, or into a linked object when the name contains a dot.
	''' </summary>
	Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements SAFTypeLibNET.ISAFObject.Field
		Get
			Return mData.Field(pIndex)
		End Get
		Set(ByVal value As Object)
			If IsReference(value) AndAlso Not TypeOf value Is String Then
				mData.Field(pIndex) = value
			Else
				' The name is split at the first dot only. For example, "FRROLE.NAME" gives lIndex
				' = 7, the field "FRROLE" and the sub-field "NAME". The left part must name a
				' linked-object field, or the conversion to ISAFObject fails. The remainder is
				' passed whole to that object's Field, dots and all.
				If InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
					'Link field property
					mData.let_Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.SAF_DBVISIBLE, True)
					Dim lRow As SAFTypeLibNET.ISAFObject
					Dim lIndex As Integer
					lIndex = InStr(1, pIndex, ".", CompareMethod.Binary)
					lRow = mData.Field(Left(pIndex, lIndex - 1))
					lRow.Field(Mid(pIndex, lIndex + 1)) = value
				Else
					mData.let_Field(pIndex, value)
				End If

			End If
		End Set
	End Property

	Private Property ISAFObject_Order() As String Implements SAFTypeLibNET.ISAFObject.Order
		Get
			Return mData.Order
		End Get
		Set(ByVal value As String)
			mData.Order = value
		End Set
	End Property

	Private Property ISAFObject_Filter() As String Implements SAFTypeLibNET.ISAFObject.Filter
		Get
			Return mData.Filter
		End Get
		Set(ByVal value As String)
			mData.Filter = value
		End Set
	End Property

	Private Property ISAFObject_Query() As String Implements SAFTypeLibNET.ISAFObject.Query
		Get
			Return mData.Query
		End Get
		Set(ByVal value As String)
			mData.Query = value
		End Set
	End Property

	Private ReadOnly Property ISAFObject_BOF() As Boolean Implements SAFTypeLibNET.ISAFObject.BOF
		Get
			Return mData.BOF
		End Get
	End Property

	Private ReadOnly Property ISAFObject_EOF() As Boolean Implements SAFTypeLibNET.ISAFObject.EOF
		Get
			Return mData.EOF
		End Get
	End Property

	Private Property ISAFObject_Bookmark() As Object Implements SAFTypeLibNET.ISAFObject.Bookmark
		Get
			Return mData.Bookmark
		End Get
		Set(ByVal value As Object)
			mData.Bookmark = value
		End Set
	End Property

	''' <summary>
	''' Some attributes are answered by this class itself: the index description, the rules table,
	''' the error text, and fixed values for create params, version check and help context. Every
	''' other index goes to the inner object.
	''' </summary>
	Private Property ISAFObject_Attributes(ByVal index As SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements SAFTypeLibNET.ISAFObject.Attributes
		Get
			Dim lParams As SAFParamsTypeLib.ISAFParams

			Select Case index
				Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAF_CLUSTEREDFIELD
					' A new parameter set is built on every read. It describes the
					' clustered/primary key ID, unique indexes on DXCODE and CODE, and plain
					' indexes on the three foreign-key columns declared in InitFields.
					lParams = mSAFConnect.Parent.newISAFParams
					ServFunctions.SAFServFunctions.ParamsValue(lParams, "Clustered") = "ID"
					ServFunctions.SAFServFunctions.ParamsValue(lParams, "Primary") = "ID"

					ServFunctions.SAFServFunctions.ParamsValue(lParams, "U_FRDescription_DXCODE", "Unique") = True
					ServFunctions.SAFServFunctions.ParamsValue(lParams, "U_FRDescription_DXCODE", "Field_1") = "DXCODE"

					ServFunctions.SAFServFunctions.ParamsValue(lParams, "U_FRDescription_CODE", "Unique") = True
					ServFunctions.SAFServFunctions.ParamsValue(lParams, "U_FRDescription_CODE", "Field_1") = "CODE"

					ServFunctions.SAFServFunctions.ParamsValue(lParams, "I_FRDescription_IDFRROLE", "Field_1") = "IDFRROLE"
					ServFunctions.SAFServFunctions.ParamsValue(lParams, "I_FRDescription_IDBQSTATEMENT", "Field_1") = "IDBQSTATEMENT"
					ServFunctions.SAFServFunctions.ParamsValue(lParams, "I_FRDescription_IDFRTAXONOMYPERIOD", "Field_1") = "IDFRTAXONOMYPERIOD"

					Return lParams
				Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAF_RULES
					' The bounds (5, 2) give 6 rows of 3 columns: a related type, its column that
					' refers to this row's ID, and a flag that is True only for FRFormula. Adding
					' a rule means raising the first bound.
					Dim lRules(5, 2) As Object
					lRules(0, 0) = "FRDescriptionCol" : lRules(0, 1) = "IDFRDESCRIPTION" : lRules(0, 2) = False
					lRules(1, 0) = "FRDescriptionRow" : lRules(1, 1) = "IDFRDESCRIPTION" : lRules(1, 2) = False
					lRules(2, 0) = "FRDescriptionPeriod" : lRules(2, 1) = "IDFRDESCRIPTION" : lRules(2, 2) = False
					lRules(3, 0) = "FQDescRow" : lRules(3, 1) = "IDFRDESCRIPTION" : lRules(3, 2) = False
					lRules(4, 0) = "FRFormula" : lRules(4, 1) = "IDFRDESCRIPTION" : lRules(4, 2) = True
					lRules(5, 0) = "FPReport" : lRules(5, 1) = "IDFRDESCRIPTION" : lRules(5, 2) = False
					Return lRules
				' Returns the text left by the last failed IsValid. It may be empty, or stale if a
				' later check passed.
				Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAF_ERRORDESCRIPTION
					'Get error description
					Return mErrorDescription
				Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAF_CREATEPARAMS
					'Do not modify this line!!!
					Return False
				Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAF_VERSIONCHECK
					Return False
				Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAF_HELPCONTEXT
					Return 3103
				Case Else
					Return mData.Attributes(index)
			End Select
		End Get
		Set(ByVal value As Object)
			' Uses the same object-versus-value split as the Field setter, so object values are
			' assigned as references and everything else uses let_Attributes.
			If IsReference(value) AndAlso Not TypeOf value Is String Then
				mData.Attributes(index) = value
			Else
				mData.let_Attributes(index, value)
			End If
		End Set
	End Property

	Private Property ISAFObject_Tag() As Object Implements SAFTypeLibNET.ISAFObject.Tag
		Get
			Return mData.Tag
		End Get
		Set(ByVal value As Object)
			mData.Tag = value
		End Set
	End Property

	''' <summary>
	''' Only the first assignment creates the inner object. It sets the inner object's Parent and
	''' SAFConnect before InitFields builds the fields. A later assignment replaces only
	''' mSAFConnect, so the inner object keeps the first connection.
	''' </summary>
	Private Property ISAFObject_SAFConnect() As SAFTypeLibNET.ISAFConnect Implements SAFTypeLibNET.ISAFObject.SAFConnect
		Get
			Return mSAFConnect
		End Get
		Set(ByVal Value As SAFTypeLibNET.ISAFConnect)
			mSAFConnect = Value
			If mData Is Nothing Then
				mData = mSAFConnect.GetISAFObjectImpl
				mData.Parent = Me
				mData.SAFConnect = mSAFConnect
				InitFields()
			End If
		End Set
	End Property

	''' <summary>
	''' Only stores and returns the value. It is not passed to the inner object.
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
