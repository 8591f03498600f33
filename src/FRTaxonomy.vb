' Presents a financial-reporting taxonomy record set to COM callers as an ISAFObject, and hands
' almost every member to an inner ISAFObject held in mData. Setting SAFConnect must come first:
' the first time it runs, it creates mData, makes this object its parent and calls InitFields to
' define the FRTAXONOMY columns, the links and the base query. Update fills DXCode, stamps TS,
' clears the archive flag and checks unique fields before it saves, and IsValid requires a Code.
' Attributes answers index layout, delete links, error text and a few fixed flags itself. IsValid
' and Update write mErrorDescription, and Attributes reads it back.
Option Compare Text

''' <summary>
''' These COM attributes register the class under this ProgId, and ClassInterfaceType.None stops an
''' automatic class interface, so COM clients reach it through ISAFObject only.
''' </summary>
<System.Runtime.InteropServices.ProgId("FRTaxonomy_NET.FRTaxonomy")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(SAFTypeLibNET.ISAFObject))> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class FRTaxonomy : Implements SAFTypeLibNET.ISAFObject
	''' <summary>
	''' The connection that supplies the inner object, new parameter sets, translations and user
	''' options.
	''' </summary>
	Private mSAFConnect As SAFTypeLibNET.ISAFConnect
	''' <summary>
	''' The inner object that does the real work, created once in the SAFConnect setter; SAFConnect
	''' must therefore be set before any member that reads mData is used.
	''' </summary>
	Private mData As SAFTypeLibNET.ISAFObject
	''' <summary>
	''' Only stored and returned by Parent; it is separate from mData.Parent, which the SAFConnect
	''' setter points at this object.
	''' </summary>
	Private mParent As SAFTypeLibNET.ISAFObject

	''' <summary>
	''' The last error message written by IsValid or Update and returned by
	''' Attributes(sysErrorDescription); nothing here resets it, so it keeps a message until another
	''' one overwrites it.
	''' </summary>
	Private mErrorDescription As String = ""

	''' <summary>
	''' The checks run in a fixed order: the inner object's own validity first, with its error text
	''' copied; then an empty set passes; then the current record must have a Code.
	''' </summary>
	Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements SAFTypeLibNET.ISAFObject.IsValid
			Get
					If Not mData.IsValid Then
							mErrorDescription = mData.Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.sysErrorDescription)
									Return False
					End If

					' At EOF there is no current record to check, so an empty result is reported
					' as valid.
					If mData.EOF Then
					Return True
				End If

					' OrElse makes sure the string comparison never runs on a DBNull value, and
					' Option Compare Text makes the empty-string test case-insensitive.
					If IsDBNull(mData.Field("Code")) OrElse mData.Field("Code") = "" Then
							' The message joins the translated "Code" label and the translated
							' "Err_MustHaveAValue" text, both taken from the base language into
							' the current language, with no separator added.
							mErrorDescription = mSAFConnect.Parent.Translate("Code", SAFTypeLibNET.SAFLanguageEnum.sysSAFBaseLanguage, SAFTypeLibNET.SAFLanguageEnum.sysSAFCurrentLanguage) _
												& mSAFConnect.Parent.Translate("Err_MustHaveAValue", SAFTypeLibNET.SAFLanguageEnum.sysSAFBaseLanguage, SAFTypeLibNET.SAFLanguageEnum.sysSAFCurrentLanguage)
							Return False
					End If

		 ISAFObject_IsValid = True
				End Get
		End Property

	''' <summary>
	''' When the caller passes no params, a new set is created, and a nonzero pID is stored under
	''' "ID"/"1"; because params is ByRef, the caller gets that set back. For example, Execute("X",
	''' Nothing, 42) sends a new set holding ID 42, while Execute("X", p, 42) sends p unchanged and
	''' ignores 42.
	''' </summary>
	Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef params As SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements SAFTypeLibNET.ISAFObject.Execute
		If params Is Nothing Then
			params = mSAFConnect.Parent.newISAFParams
			If pID <> 0 Then
				ServFunctions.SAFServFunctions.ParamsValue(params, "ID", "1") = pID
			End If
		End If
		' The inner call always gets pID 0, so an ID can only reach it through params.
		ISAFObject_Execute = mData.Execute(name, params, 0)

	End Function

	''' <summary>
	''' Rebuilds the field list from scratch: the plain columns first, then the object-link fields,
	''' and last the base SELECT. It is called from the SAFConnect setter once mData exists.
	''' </summary>
	Private Sub InitFields()
		Dim F As SAFTypeLibNET.ISAFField
		With mData.Fields
			.Clear()
			F = .newField()
			With F
				.Name = "ID"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeNumerical
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFHidden) = True
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFUniqueValue) = True
				' ID is the hidden primary key, and every link below with a LinkProperty value of
				' "ID" joins on it.
				.IndexType = SAFTypeLibNET.IndexTypeEnum.sysSAFIndexPrimary
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "SYS_FLAGS"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeFlag
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFUniqueValue) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "RECORD_STATE"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeString
				' The size of 1 limits RECORD_STATE to a single character.
				.Size = 1
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "VALIDTO"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeNumerical
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "VALIDFROM"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeNumerical
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "TS"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeDate_Time
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFUniqueValue) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "TAGNAME"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeString
				.Size = 255
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "SUBSTITUTIONGROUP"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeString
				.Size = 127
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFOptional) = True
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "SAFINDEX"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeString
				.Size = 127
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFOptional) = True
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFUniqueValue) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "PERIODTYPE"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeString
				.Size = 127
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFOptional) = True
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "NAME"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeString
				.Size = 255
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "MINOCCURS"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeNumerical
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "MAXOCCURS"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeNumerical
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "ISNILLABLE"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeBoolean
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "ISABSTRACT"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeBoolean
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "DXCODE"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeString
				.Size = 255
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
				' This unique index matches the U_FRTaxonomy_DXCODE entry reported by Attributes,
				' and Update fills the field when it is empty.
				.IndexType = SAFTypeLibNET.IndexTypeEnum.sysSAFIndexUnique
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "DESCRIPTION"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeText
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "DATATYPE"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeString
				.Size = 127
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFOptional) = True
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "CODE"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeString
				.Size = 255
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
				' This unique index matches U_FRTaxonomy_CODE, and IsValid rejects a record whose
				' Code is empty.
				.IndexType = SAFTypeLibNET.IndexTypeEnum.sysSAFIndexUnique
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "BALANCE"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeString
				.Size = 127
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFOptional) = True
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatory) = True
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "IDTYPEDITEM"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeNumerical
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFUniqueValue) = True
				.Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sysSAFMandatoryIfSet) = True
				' A foreign index that matches I_FRTaxonomy_IDTYPEDITEM; it holds the ID of
				' another FRTaxonomy row, which the TYPEDITEM link resolves.
				.IndexType = SAFTypeLibNET.IndexTypeEnum.sysSAFIndexForeign
			End With
			.Add(F)
			'
			F = .newField()
			' This child link selects FRRoleRel rows whose IDFRTAXONOMY equals this record's ID,
			' and the LinkProperty pairs that column with ID to fill the <?> in LinkQuery.
			With F
				.Name = "FRRoleRel"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeObject
				.LinkObject = "FRRoleRel"
        .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.sysSAFLinkFromForeign Or SAFTypeLibNET.LinkAttributeEnum.sysSAFLinkAutoQuery
				.LinkQuery = "IDFRTAXONOMY=<?>"
				With .LinkProperty
					.Name = "IDFRTAXONOMY"
					.Value = "ID"
				End With
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "FRTaxonomySubst"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeObject
				.LinkObject = "FRTaxonomySubst"
        .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.sysSAFLinkFromForeign Or SAFTypeLibNET.LinkAttributeEnum.sysSAFLinkAutoQuery
				.LinkQuery = "IDFRTAXONOMY=<?>"
				With .LinkProperty
					.Name = "IDFRTAXONOMY"
					.Value = "ID"
				End With
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "FRTaxonomyType"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeObject
				.LinkObject = "FRTaxonomyType"
        ' Unlike the other child links, this one is flagged AutoUpdate instead of AutoQuery.
        .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.sysSAFLinkFromForeign Or SAFTypeLibNET.LinkAttributeEnum.sysSAFLinkAutoUpdate
				.LinkQuery = "IDFRTAXONOMY=<?>"
				With .LinkProperty
					.Name = "IDFRTAXONOMY"
					.Value = "ID"
				End With
			End With
			.Add(F)
			'
			F = .newField()
			With F
				' This field targets the same FRTaxonomyType object as above, but it joins on
				' IDELEMENT and is flagged FromPrimary.
				.Name = "ELEMENTTAXONOMYTYPE"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeObject
				.LinkObject = "FRTaxonomyType"
        .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.sysSAFLinkFromPrimary Or SAFTypeLibNET.LinkAttributeEnum.sysSAFLinkAutoQuery
				.LinkQuery = "IDELEMENT=<?>"
				With .LinkProperty
					.Name = "IDELEMENT"
					.Value = "ID"
				End With
			End With
			.Add(F)
			'
			F = .newField()
			With F
				.Name = "ELEMENTTAXONOMYSUBST"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeObject
				.LinkObject = "FRTaxonomySubst"
        .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.sysSAFLinkFromPrimary Or SAFTypeLibNET.LinkAttributeEnum.sysSAFLinkAutoQuery
				.LinkQuery = "IDELEMENT=<?>"
				With .LinkProperty
					.Name = "IDELEMENT"
					.Value = "ID"
				End With
			End With
			.Add(F)
			'
			F = .newField()
			With F
				' A self-link that lists the other FRTaxonomy rows whose IDTYPEDITEM points at
				' this record's ID.
				.Name = "FRTAXONOMY_TYPEDITEM"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeObject
				.LinkObject = "FRTAXONOMY"
        .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.sysSAFLinkFromPrimary Or SAFTypeLibNET.LinkAttributeEnum.sysSAFLinkAutoQuery
				.LinkQuery = "IDTYPEDITEM=<?>"
				With .LinkProperty
					.Name = "IDTYPEDITEM"
					.Value = "ID"
				End With
			End With
			.Add(F)
			'
			F = .newField()
			With F
				' The reverse of FRTAXONOMY_TYPEDITEM: it finds the row whose primary ID equals
				' this record's IDTYPEDITEM, so it yields at most one row.
				.Name = "TYPEDITEM"
				.FType = SAFTypeLibNET.SAFDataType.sysSAFTypeObject
				.LinkObject = "FRTAXONOMY"
        .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.sysSAFLinkFromOID
				.LinkQuery = "ID=<?>"
				With .LinkProperty
					.Name = "ID"
					.Value = "IDTYPEDITEM"
				End With
			End With
			.Add(F)
			'
		End With
		' The base query loads the whole table; the Query, Filter and Order members below can
		' narrow or replace it later.
		mData.Query = "SELECT * FROM FRTAXONOMY"
	End Sub

	Private ReadOnly Property ISAFObject_SAFType() As String Implements SAFTypeLibNET.ISAFObject.SAFType
		Get
			' A fixed type name, the same for every instance.
			ISAFObject_SAFType = "FRTaxonomy"
		End Get
	End Property

	''' <summary>
	''' Init and AddNew pass straight to the inner object.
	''' </summary>
	Private Function ISAFObject_Init() As Boolean Implements SAFTypeLibNET.ISAFObject.Init
		ISAFObject_Init = mData.Init
	End Function

	Private Function ISAFObject_AddNew() As Boolean Implements SAFTypeLibNET.ISAFObject.AddNew
		ISAFObject_AddNew = mData.AddNew
	End Function

	''' <summary>
	''' The order is DXCode, TS, flags, uniqueness check, then save, so the inner Update only ever
	''' sees the stamped values.
	''' </summary>
	Private Function ISAFObject_Update() As Boolean Implements SAFTypeLibNET.ISAFObject.Update
        ' An empty or null DXCode gets a generated value. Otherwise, when the global user option
        ' GDocument/UpdateRegisterXML is on (default False), Code overwrites DXCode. For example,
        ' with DXCode "A1" and Code "B2", the option on gives "B2" and the option off keeps "A1".
        If IsDBNull(mData.Field("DXCode")) OrElse mData.Field("DXCode") = "" Then
            mData.Field("DXCode") = ServFunctions.SAFServFunctions.GetDXCode(mData, "")
        ElseIf mSAFConnect.GetUserOption(SAFTypeLibNET.SAFUserOptionsEnum.SAF_UO_GLOBAL, "GDocument", "UpdateRegisterXML", 0, False) Then
            mData.Field("DXCode") = mData.Field("Code")
		End If
		' TS gets the local time on every save attempt, including attempts that the uniqueness
		' check below then rejects.
		mData.Field("TS") = Now()
		' Clears only the archive bit, 256, of SYS_FLAGS and keeps every other bit. For example,
		' 260 becomes 260 - 256 = 4, while 5 stays 5 - 0 = 5.
		mData.Field("SYS_FLAGS") = mData.Field("SYS_FLAGS") - (mData.Field("SYS_FLAGS") And SAFTypeLibNET.SAFSysFlagsEnum.SAF_SYSFLAG_ARCHIVE)

		' CheckUniqueFields returns an empty string when the unique fields are acceptable and a
		' message otherwise.
		Dim uniqueError As String
		uniqueError = ServFunctions.SAFServFunctions.CheckUniqueFields(mData)
		If uniqueError <> "" Then
			' On a conflict, the pending edit is cancelled first and then the dirty flag is
			' cleared. The message is stored both here and on mData, so either object's error
			' description shows it, and False is returned without calling mData.Update.
			ISAFObject_CancelUpdate()
			mData.Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.sysIsDirty) = False
			mErrorDescription = uniqueError
			mData.Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.sysErrorDescription) = uniqueError
			Return False
		End If
		ISAFObject_Update = mData.Update
	End Function

	''' <summary>
	''' Update also calls this to abandon an edit after a uniqueness failure.
	''' </summary>
	Private Function ISAFObject_CancelUpdate() As Boolean Implements SAFTypeLibNET.ISAFObject.CancelUpdate
		ISAFObject_CancelUpdate = mData.CancelUpdate
	End Function

	''' <summary>
	''' Forwards straight to mData and does not consult the sysAllowDelete value that Attributes
	''' reports.
	''' </summary>
	Private Function ISAFObject_Delete() As Boolean Implements SAFTypeLibNET.ISAFObject.Delete
		ISAFObject_Delete = mData.Delete
	End Function

	''' <summary>
	''' Move and the record-navigation members below forward their arguments unchanged, so the
	''' cursor position lives entirely in mData.
	''' </summary>
	Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements SAFTypeLibNET.ISAFObject.Move
		ISAFObject_Move = mData.Move(off, start)
	End Function

	Private Function ISAFObject_FirstRec() As Boolean Implements SAFTypeLibNET.ISAFObject.FirstRec
		ISAFObject_FirstRec = mData.FirstRec
	End Function

	Private Function ISAFObject_LastRec() As Boolean Implements SAFTypeLibNET.ISAFObject.LastRec
		ISAFObject_LastRec = mData.LastRec
	End Function

	Private Function ISAFObject_PrevRec() As Boolean Implements SAFTypeLibNET.ISAFObject.PrevRec
		ISAFObject_PrevRec = mData.PrevRec
	End Function

	Private Function ISAFObject_NextRec() As Boolean Implements SAFTypeLibNET.ISAFObject.NextRec
		ISAFObject_NextRec = mData.NextRec
	End Function

	''' <summary>
	''' The count comes from the inner object's current result.
	''' </summary>
	Private ReadOnly Property ISAFObject_Count() As Integer Implements SAFTypeLibNET.ISAFObject.Count
		Get
			ISAFObject_Count = mData.Count
		End Get
	End Property

	''' <summary>
	''' All three requery flags pass through with their defaults intact.
	''' </summary>
	Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements SAFTypeLibNET.ISAFObject.Requery
		ISAFObject_Requery = mData.Requery(memberQuery, deep, localQuery)
	End Function

	Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFTypeLibNET.SAFFindDirectionEnum = SAFTypeLibNET.SAFFindDirectionEnum.sysSAFFindForward) As Boolean Implements SAFTypeLibNET.ISAFObject.Find
		ISAFObject_Find = mData.Find(vFind, direction)
	End Function

	Private Function ISAFObject_ChangeStructure(ByVal newFields As SAFTypeLibNET.ISAFFields) As Boolean Implements SAFTypeLibNET.ISAFObject.ChangeStructure
		ISAFObject_ChangeStructure = mData.ChangeStructure(newFields)
	End Function

	Private ReadOnly Property ISAFObject_LinkProperty() As SAFTypeLibNET.ISAFProperty Implements SAFTypeLibNET.ISAFObject.LinkProperty
		Get
			ISAFObject_LinkProperty = mData.LinkProperty
		End Get
	End Property

	''' <summary>
	''' The defaults, rows -1 and includeBookmarks True, are handed on as they are.
	''' </summary>
	Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements SAFTypeLibNET.ISAFObject.GetRows
		ISAFObject_GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
	End Function

	Private ReadOnly Property ISAFObject_Fields() As SAFTypeLibNET.ISAFFields Implements SAFTypeLibNET.ISAFObject.Fields
		Get
			ISAFObject_Fields = mData.Fields
		End Get
	End Property

	''' <summary>
	''' Reads pass through. Writes of object references other than strings go straight to mData. A
	''' string or value written to a dotted name "Link.Column" is split at the first dot and written
	''' into the linked object. For example, "TYPEDITEM.NAME" gives p = 10, link "TYPEDITEM" and
	''' column "NAME", while "A.B.C" writes column "B.C" of link "A".
	''' </summary>
	Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements SAFTypeLibNET.ISAFObject.Field
		Get
			ISAFObject_Field = mData.Field(pIndex)
		End Get
		Set(ByVal Value As Object)
			' IsReference is also true for strings, so the TypeOf test sends strings to the
			' dotted-name branch.
			If IsReference(Value) AndAlso Not TypeOf Value Is String Then
				mData.Field(pIndex) = Value
			Else
        If InStr(pIndex, ".") > 0 Then
					' Type checking is switched off on mData before the linked write, and this
					' setter never switches it back on.
					mData.Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.sysIgnoreSAFTypeChecking) = True
					Dim p As Integer
					Dim L As SAFTypeLibNET.ISAFObject
					p = InStr(pIndex, ".")
					' The part before the dot must name a field that holds an ISAFObject, such as
					' one of the object-link fields defined in InitFields.
					L = mData.Field(Left(pIndex, p - 1))
					L.Field(Mid(pIndex, p + 1)) = Value
				Else
					mData.Field(pIndex) = Value
				End If
			End If
		End Set
	End Property

	Private Property ISAFObject_Order() As String Implements SAFTypeLibNET.ISAFObject.Order
		Get
			ISAFObject_Order = mData.Order
		End Get
		Set(ByVal Value As String)
			mData.Order = Value
		End Set
	End Property

	Private Property ISAFObject_Filter() As String Implements SAFTypeLibNET.ISAFObject.Filter
		Get
			ISAFObject_Filter = mData.Filter
		End Get
		Set(ByVal Value As String)
			mData.Filter = Value
		End Set
	End Property

	''' <summary>
	''' Setting Query replaces the SELECT installed by InitFields.
	''' </summary>
	Private Property ISAFObject_Query() As String Implements SAFTypeLibNET.ISAFObject.Query
		Get
			ISAFObject_Query = mData.Query
		End Get
		Set(ByVal Value As String)
			mData.Query = Value
		End Set
	End Property

	Private ReadOnly Property ISAFObject_BOF() As Boolean Implements SAFTypeLibNET.ISAFObject.BOF
		Get
			ISAFObject_BOF = mData.BOF
		End Get
	End Property

	Private ReadOnly Property ISAFObject_EOF() As Boolean Implements SAFTypeLibNET.ISAFObject.EOF
		Get
			ISAFObject_EOF = mData.EOF
		End Get
	End Property

	Private Property ISAFObject_Bookmark() As Object Implements SAFTypeLibNET.ISAFObject.Bookmark
		Get
			ISAFObject_Bookmark = mData.Bookmark
		End Get
		Set(ByVal Value As Object)
			mData.Bookmark = Value
		End Set
	End Property

	''' <summary>
	''' Six attribute keys are answered here, and all others go to mData.
	''' </summary>
	Private Property ISAFObject_Attributes(ByVal index As SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements SAFTypeLibNET.ISAFObject.Attributes
		Get
			Select Case index
				Case SAFTypeLibNET.ISAFObjectAttributeEnum.sysSAFClusteredIndexField
					' A new parameter set is built on each read. It describes the clustered and
					' primary index on ID, unique indexes on DXCODE and CODE, and a plain index on
					' IDTYPEDITEM, matching the IndexType settings in InitFields.
					Dim ps As SAFParamsTypeLib.ISAFParams
					ps = mSAFConnect.Parent.newISAFParams
					ServFunctions.SAFServFunctions.ParamsValue(ps, "Clustered") = "ID"
					ServFunctions.SAFServFunctions.ParamsValue(ps, "Primary") = "ID"
					ServFunctions.SAFServFunctions.ParamsValue(ps, "U_FRTaxonomy_DXCODE", "Unique") = True
					ServFunctions.SAFServFunctions.ParamsValue(ps, "U_FRTaxonomy_DXCODE", "Field_1") = "DXCODE"
					ServFunctions.SAFServFunctions.ParamsValue(ps, "U_FRTaxonomy_CODE", "Unique") = True
					ServFunctions.SAFServFunctions.ParamsValue(ps, "U_FRTaxonomy_CODE", "Field_1") = "CODE"
					ServFunctions.SAFServFunctions.ParamsValue(ps, "I_FRTaxonomy_IDTYPEDITEM", "Field_1") = "IDTYPEDITEM"
					ISAFObject_Attributes = ps

				Case SAFTypeLibNET.ISAFObjectAttributeEnum.sysAllowDeleteLinks
					' ReDim L(15, 2) gives 16 rows of (object, linking column, flag). The flag is
					' False for the IDFRTAXONOMY links of FRRoleRel, FRTaxonomySubst,
					' FRTaxonomyType and FPReportRow, and True for the other 12 rows; a new row
					' needs a larger first bound.
					Dim L(,) As Object
					ReDim L(15, 2)
					L(0, 0) = "FRRoleRel"
					L(0, 1) = "IDFRTAXONOMY"
					L(0, 2) = False
					L(1, 0) = "FRTaxonomySubst"
					L(1, 1) = "IDFRTAXONOMY"
					L(1, 2) = False
					L(2, 0) = "FRTaxonomyType"
					L(2, 1) = "IDFRTAXONOMY"
					L(2, 2) = False
					L(3, 0) = "FRTaxonomyType"
					L(3, 1) = "IDELEMENT"
					L(3, 2) = True
					L(4, 0) = "FRTaxonomySubst"
					L(4, 1) = "IDELEMENT"
					L(4, 2) = True
					L(5, 0) = "FRTaxonomySubst"
					L(5, 1) = "IDDIMENSION"
					L(5, 2) = True
					L(6, 0) = "FRTaxonomy"
					L(6, 1) = "IDTYPEDITEM"
					L(6, 2) = True
					L(7, 0) = "FRDescriptionCol"
					L(7, 1) = "IDFRTAXONOMY"
					L(7, 2) = True
					L(8, 0) = "FRDescriptionCol"
					L(8, 1) = "IDDIMENSION"
					L(8, 2) = True
					L(9, 0) = "FRDescriptionCol"
					L(9, 1) = "IDHYPERCUBE"
					L(9, 2) = True
					L(10, 0) = "FRDescriptionRow"
					L(10, 1) = "IDFRTAXONOMY"
					L(10, 2) = True
					L(11, 0) = "FRDescriptionRow"
					L(11, 1) = "IDDIMENSION"
					L(11, 2) = True
					L(12, 0) = "FRDescriptionRow"
					L(12, 1) = "IDHYPERCUBE"
					L(12, 2) = True
					L(13, 0) = "FRDescriptionRow"
					L(13, 1) = "IDALLOCATION"
					L(13, 2) = True
					L(14, 0) = "FPReportRow"
					L(14, 1) = "IDFRTAXONOMY"
					L(14, 2) = False
					L(15, 0) = "FQDescRow"
					L(15, 1) = "IDFRTAXONOMY"
					L(15, 2) = True
					ISAFObject_Attributes = L

				' Returns the text last set by IsValid or Update.
				Case SAFTypeLibNET.ISAFObjectAttributeEnum.sysErrorDescription
					ISAFObject_Attributes = mErrorDescription

				' Delete and Update permission are reported as False whatever the current record
				' holds.
				Case SAFTypeLibNET.ISAFObjectAttributeEnum.sysAllowDelete
					ISAFObject_Attributes = False

				Case SAFTypeLibNET.ISAFObjectAttributeEnum.sysAllowUpdate
					ISAFObject_Attributes = False

				' A constant collection ID that is not derived from any record data.
				Case SAFTypeLibNET.ISAFObjectAttributeEnum.sysWorkingCollectionID
					ISAFObject_Attributes = 3105

				' Every other key, including those that Update writes, is read from the inner
				' object.
				Case Else
					ISAFObject_Attributes = mData.Attributes(index)
			End Select
		End Get
		Set(ByVal Value As Object)
			If IsReference(Value) AndAlso Not TypeOf Value Is String Then
				mData.Attributes(index) = Value
			Else
				mData.Attributes(index) = Value
			End If
		End Set
	End Property

	Private Property ISAFObject_Tag() As Object Implements SAFTypeLibNET.ISAFObject.Tag
		Get
			ISAFObject_Tag = mData.Tag
		End Get
		Set(ByVal Value As Object)
			mData.Tag = Value
		End Set
	End Property

	''' <summary>
	''' The first set stores the connection, creates mData, parents it to this object, hands it the
	''' connection and defines the fields. Later sets only replace mSAFConnect, so mData keeps the
	''' connection it was first given.
	''' </summary>
	Private Property ISAFObject_SAFConnect() As Mellaria.SAF.SAFTypeLibNET.ISAFConnect Implements SAFTypeLibNET.ISAFObject.SAFConnect
		Get
			ISAFObject_SAFConnect = mSAFConnect
		End Get
		Set(ByVal Value As Mellaria.SAF.SAFTypeLibNET.ISAFConnect)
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
	''' The parent is only stored and returned; it is not passed on to mData.
	''' </summary>
	Private Property ISAFObject_Parent() As Mellaria.SAF.SAFTypeLibNET.ISAFObject Implements SAFTypeLibNET.ISAFObject.Parent
		Get
			ISAFObject_Parent = mParent
		End Get
		Set(ByVal Value As Mellaria.SAF.SAFTypeLibNET.ISAFObject)
			mParent = Value
		End Set
		End Property
End Class
