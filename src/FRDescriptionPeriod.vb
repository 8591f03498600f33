' Presents one table of rows through the SAF object interface by wrapping an inner SAF object,
' mData, and passing nearly every member straight to it. Setting SAFConnect is the entry point:
' the first assignment creates mData, makes this wrapper its Parent, and defines the field schema
' and base query through InitFields. Init then applies a default order and loads rows. Only a few
' members add behaviour of their own: Execute routes "MoveRow" to the shared row-moving service,
' the Field setter can write through a dotted path into a linked object, IsValid records error
' text, and Attributes answers link, index and row-moving queries itself. Option Compare Text
' makes string comparisons here case-insensitive, including Execute's Select Case and the
' empty-Order check in Init.
Option Compare Text
Option Explicit On

Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' SAF object serving FRDescriptionPeriod data
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(ISAFObject))> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ProgId("FRDescriptionPeriod_NET.FRDescriptionPeriod")> _
Public Class FRDescriptionPeriod
	Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject

	''' <summary>
	''' Stays Nothing until SAFConnect is set. Execute and Attributes dereference
	''' mSAFConnect.Parent, so they fail if they are called before the connection is assigned.
	''' </summary>
	Private mSAFConnect As ISAFConnect
	''' <summary>
	''' Object holding data, table FRDescriptionPeriod
	''' </summary>
	Private mData As ISAFObject
	''' <summary>
	''' "Parent" object
	''' </summary>
	Private mParent As ISAFObject
	''' <summary>
	''' Filled only by IsValid when a check fails and returned by Attributes(sofaErrorDescription).
	''' A later successful check does not clear it.
	''' </summary>
	Private mErrorDescription As String = ""
	''' <summary>
	''' Initializes data, sets data queries...
	''' </summary>
	Private Function Init() As Boolean Implements ISAFObject.Init
		' The default order applies only when none is set, so an Order assigned before Init is
		' kept. Rows sort by SortNo and then by ID.
		If (mData.Order = "") Then mData.Order = "SortNo, ID"
		Init = mData.Init
		' Moving to the last row and back leaves the cursor on the first row. The results of both
		' moves are ignored, so Init returns only what mData.Init returned.
		mData.LastRec()
		mData.FirstRec()
	End Function
	''' <summary>
	''' Executes move of row
	''' </summary>
	Public Function MoveRow(ByRef pParams As ISAFParams)
		' Expects params carrying "OB" (the data object) and "Direction", as Attributes builds
		' them. The function declares no return type, so it returns the service's result as
		' Object.
		MoveRow = SAFServFunctions.MoveRecord(pParams)
	End Function
	''' <summary>
	''' Executes function for SAF object.
	''' </summary>
	Private Function Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
		' When no params are passed, a fresh set is created and, because params is ByRef, handed
		' back to the caller. The ID is stored under "ID"/"1" only when it is nonzero, so for
		' example Execute("X", Nothing, 15) carries ID 15, while pID 0 adds nothing.
		If params Is Nothing Then
			params = mSAFConnect.Parent.newISAFParams
			If pID <> 0 Then SAFServFunctions.ParamsValue(params, "ID", "1") = pID
		End If
		' Because of Option Compare Text, "moverow" also matches. Every other name is forwarded
		' with pID 0, since any ID already sits in params.
		Select Case name
			Case "MoveRow"
				Return MoveRow(params)
			Case Else
				Return mData.Execute(name, params, 0)
		End Select
	End Function
	''' <summary>
	''' Initializes fields and queries of SAF object
	''' </summary>
	Private Sub InitFields()
		' Runs only from the SAFConnect setter, once mData exists. Clearing first means the list
		' holds exactly the fields added below.
		Dim pFlds As ISAFFields = mData.Fields
		Dim pField As ISAFField

		Call pFlds.Clear()

		' ID is the primary key, read-only and not null.
		pField = pFlds.newField
		With pField
			.Name = "ID"
			.FType = SAFDataType.sdtInteger
			.Attributes(ISAFFieldAttributeEnum.sfaReadonly) = True
			.Attributes(ISAFFieldAttributeEnum.sfaNotnull) = True
			.IndexType = IndexTypeEnum.sitPrimary
		End With
		Call pFlds.Add(pField)

		pField = pFlds.newField
		With pField
			.Name = "SYS_FLAGS"
			.FType = SAFDataType.sdtByte
			.Attributes(ISAFFieldAttributeEnum.sfaNotnull) = True
		End With
		Call pFlds.Add(pField)

		' VALIDTO, VALIDFROM and SORTNO are private integers. SORTNO feeds the default order set
		' in Init.
		pField = pFlds.newField
		With pField
			.Name = "VALIDTO"
			.FType = SAFDataType.sdtInteger
			.Attributes(ISAFFieldAttributeEnum.sfaPrivate) = True
		End With
		Call pFlds.Add(pField)

		pField = pFlds.newField
		With pField
			.Name = "VALIDFROM"
			.FType = SAFDataType.sdtInteger
			.Attributes(ISAFFieldAttributeEnum.sfaPrivate) = True
		End With
		Call pFlds.Add(pField)

		pField = pFlds.newField
		With pField
			.Name = "SORTNO"
			.FType = SAFDataType.sdtInteger
			.Attributes(ISAFFieldAttributeEnum.sfaPrivate) = True
		End With
		Call pFlds.Add(pField)

		' SAFINDEX and EMPTYMODE are ASCII strings of size 127, marked both protected and private.
		pField = pFlds.newField
		With pField
			.Name = "SAFINDEX"
			.FType = SAFDataType.sdtAsciiString
			.Size = 127
			.Attributes(ISAFFieldAttributeEnum.sfaProtected) = True
			.Attributes(ISAFFieldAttributeEnum.sfaPrivate) = True
		End With
		Call pFlds.Add(pField)

		pField = pFlds.newField
		With pField
			.Name = "INCLUDE"
			.FType = SAFDataType.sdtBoolean
			.Attributes(ISAFFieldAttributeEnum.sfaPrivate) = True
		End With
		Call pFlds.Add(pField)

		pField = pFlds.newField
		With pField
			.Name = "EMPTYMODE"
			.FType = SAFDataType.sdtAsciiString
			.Size = 127
			.Attributes(ISAFFieldAttributeEnum.sfaProtected) = True
			.Attributes(ISAFFieldAttributeEnum.sfaPrivate) = True
		End With
		Call pFlds.Add(pField)

		' The two integer key columns are each not null, marked unique and indexed for navigation.
		' The object fields below resolve them.
		pField = pFlds.newField
		With pField
			.Name = "IDFRDESCRIPTION"
			.FType = SAFDataType.sdtInteger
			.Attributes(ISAFFieldAttributeEnum.sfaNotnull) = True
			.Attributes(ISAFFieldAttributeEnum.sfaUnique) = True
			.IndexType = IndexTypeEnum.sitNavigation
		End With
		Call pFlds.Add(pField)

		pField = pFlds.newField
		With pField
			.Name = "IDFRTAXONOMYPERIOD"
			.FType = SAFDataType.sdtInteger
			.Attributes(ISAFFieldAttributeEnum.sfaNotnull) = True
			.Attributes(ISAFFieldAttributeEnum.sfaUnique) = True
			.IndexType = IndexTypeEnum.sitNavigation
		End With
		Call pFlds.Add(pField)

		pField = pFlds.newField
		With pField
			' An object-typed field whose link pairs the linked object's ID with this row's
			' IDFRDESCRIPTION column, for the "ID=<?>" link query.
			.Name = "FRDESCRIPTION"
			.FType = SAFDataType.sdtObject
			.LinkObject = "FRDESCRIPTION"
			.LinkAttributes = LinkAttributeEnum.sltAll + LinkAttributeEnum.sltQueryable
			.LinkQuery = "ID=<?>"
			With .LinkProperty
				.Name = "ID" : .Value = "IDFRDESCRIPTION"
			End With
		End With
		Call pFlds.Add(pField)

		pField = pFlds.newField
		With pField
			' Same link pattern as FRDESCRIPTION, keyed by IDFRTAXONOMYPERIOD.
			.Name = "FRTAXONOMYPERIOD"
			.FType = SAFDataType.sdtObject
			.LinkObject = "FRTAXONOMYPERIOD"
			.LinkAttributes = LinkAttributeEnum.sltAll + LinkAttributeEnum.sltQueryable
			.LinkQuery = "ID=<?>"
			With .LinkProperty
				.Name = "ID" : .Value = "IDFRTAXONOMYPERIOD"
			End With
		End With
		Call pFlds.Add(pField)

		' The base query selects all columns, so the fields defined above must match the table's
		' column names.
		mData.Query = "SELECT * FROM FRDESCRIPTIONPERIOD"

	End Sub
	''' <summary>
	''' Type of SAF object
	''' </summary>
	Private ReadOnly Property SAFType() As String Implements ISAFObject.SAFType
		Get
			SAFType = "FRDescriptionPeriod"
		End Get
	End Property
	''' <summary>
	''' This method and the record and navigation members after it are plain pass-throughs. Their
	''' results and failures come from mData unchanged.
	''' </summary>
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
	''' <summary>
	''' Number of rows in SAF object
	''' </summary>
	Private ReadOnly Property Count() As Integer Implements ISAFObject.Count
		Get
			Count = mData.Count
		End Get
	End Property
	Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
		Requery = mData.Requery(memberQuery, deep, localQuery)
	End Function
	Private Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.sfdFromStart) As Boolean Implements ISAFObject.Find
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
	''' <summary>
	''' Collection of all SAF object's fields
	''' </summary>
	Private ReadOnly Property Fields() As ISAFFields Implements ISAFObject.Fields
		Get
			Fields = mData.Fields
		End Get
	End Property
	''' <summary>
	''' Current row values of field given in pIndex
	''' </summary>
	Private Property Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
		Get
			Field = mData.Field(pIndex)
		End Get
		Set(ByVal Value As Object)
			' Non-string object references go through the reference setter. A dotted name first
			' sets attribute 7 on mData, then writes into the object held in the field named
			' before the first dot. For example, "FRTAXONOMYPERIOD.ID" has its dot at position 17,
			' giving field "FRTAXONOMYPERIOD" and sub-name "ID". Any other value goes through
			' let_Field.
			If IsReference(Value) AndAlso Not TypeOf Value Is String Then
				mData.Field(pIndex) = Value
			ElseIf InStr(1, pIndex, ".") > 0 Then
				Call mData.let_Attributes(7, True)
				Dim vStart As Integer = InStr(1, pIndex, ".")
				Dim pObject As ISAFObject = mData.Field(Left(pIndex, vStart - 1))
				pObject.Field(Mid(pIndex, vStart + 1)) = Value
			Else
				Call mData.let_Field(pIndex, Value)
			End If
		End Set
	End Property
	''' <summary>
	''' Order of SAF object rows
	''' </summary>
	Private Property Order() As String Implements ISAFObject.Order
		Get
			Order = mData.Order
		End Get
		Set(ByVal Value As String)
			mData.Order = Value
		End Set
	End Property
	''' <summary>
	''' Filter of SAF object rows
	''' </summary>
	Private Property Filter() As String Implements ISAFObject.Filter
		Get
			Filter = mData.Filter
		End Get
		Set(ByVal Value As String)
			mData.Filter = Value
		End Set
	End Property
	''' <summary>
	''' Query of the SAF object
	''' </summary>
	Private Property Query() As String Implements ISAFObject.Query
		Get
			Query = mData.Query
		End Get
		Set(ByVal Value As String)
			mData.Query = Value
		End Set
	End Property
	''' <summary>
	''' True iff current row is first row
	''' </summary>
	Private ReadOnly Property Bof() As Boolean Implements ISAFObject.BOF
		Get
			BOF = mData.BOF
		End Get
	End Property
	''' <summary>
	''' True, iff current row is last row
	''' </summary>
	Private ReadOnly Property Eof() As Boolean Implements ISAFObject.EOF
		Get
			EOF = mData.EOF
		End Get
	End Property
	''' <summary>
	''' True, iff current row is valid
	''' </summary>
	Private ReadOnly Property IsValid() As Boolean Implements ISAFObject.IsValid
		Get
			' On failure, the inner object's error text is copied into mErrorDescription before
			' returning False. Past that check, both remaining returns give True.
			Dim pRet As Boolean = mData.IsValid
			If Not pRet Then
				mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.sofaErrorDescription)
				Return False
			End If
			If mData.EOF Then Return True
			Return pRet
		End Get
	End Property
	''' <summary>
	''' Current row bookmark, unique row identifier
	''' </summary>
	Private Property Bookmark() As Object Implements ISAFObject.Bookmark
		Get
			Bookmark = mData.Bookmark
		End Get
		Set(ByVal Value As Object)
			mData.Bookmark = Value
		End Set
	End Property
	''' <summary>
	''' Attributes
	''' </summary>
	Private Property Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
		Get
			Dim pSAFParams As ISAFParams
			Dim pObjects(,) As Object
			Dim pParams As ISAFParams
			Select Case index
				' Describes the indexes: clustered and primary on ID, plus two named indexes, each
				' with ID as its Field_1 column.
				Case ISAFObjectAttributeEnum.sofaLinkParams
					pSAFParams = mSAFConnect.Parent.newISAFParams
					SAFServFunctions.ParamsValue(pSAFParams, "Clustered") = "ID"
					SAFServFunctions.ParamsValue(pSAFParams, "Primary") = "ID"
					SAFServFunctions.ParamsValue(pSAFParams, "I_FRDescriptionPeriod_IDFRDESCRIPTION", "Field_1") = "IDFRDESCRIPTION"
					SAFServFunctions.ParamsValue(pSAFParams, "I_FRDescriptionPeriod_IDFRTAXONOMYPER", "Field_1") = "IDFRTAXONOMYPERIOD"
					Return pSAFParams
				Case ISAFObjectAttributeEnum.sofaLinks
					' A 1×3 array with one row: the FRFormula object, its IDFRDESCRIPTIONPERIOD
					' field, and True.
					ReDim pObjects(0, 2)
					pObjects(0, 0) = "FRFormula"
					pObjects(0, 1) = "IDFRDESCRIPTIONPERIOD"
					pObjects(0, 2) = True
					Return pObjects
				Case ISAFObjectAttributeEnum.sofaErrorDescription
					Return mErrorDescription
				' HasBookmark and Changed always report False, whatever mData holds.
				Case ISAFObjectAttributeEnum.sofaHasBookmark
					Return False
				Case ISAFObjectAttributeEnum.sofaChanged
					Return False
				' Reading either attribute performs the move. The params carry mData as "OB" and
				' the requested enum value as "Direction", which is how the service tells the two
				' cases apart.
				Case ISAFObjectAttributeEnum.sofaMovingRowObject, ISAFObjectAttributeEnum.sofaMovingRow
					pParams = mSAFConnect.Parent.newISAFParams
					SAFServFunctions.ParamsValue(pParams, "OB") = mData
					SAFServFunctions.ParamsValue(pParams, "Direction") = index
					Return MoveRow(pParams)
				Case ISAFObjectAttributeEnum.sofaHasMovingRow
					Return True
				Case Else
					' Every other attribute is read from mData.
					Return mData.Attributes(index)
			End Select
		End Get
		Set(ByVal Value As Object)
			' Same split as the Field setter: object references through the reference setter,
			' everything else through let_Attributes.
			If IsReference(Value) AndAlso Not TypeOf Value Is String Then
				mData.Attributes(index) = Value
			Else
				Call mData.let_Attributes(index, Value)
			End If
		End Set
	End Property
	''' <summary>
	''' Object for data storage (not used in calculations)
	''' </summary>
	Private Property Tag() As Object Implements ISAFObject.Tag
		Get
			Tag = mData.Tag
		End Get
		Set(ByVal Value As Object)
			mData.Tag = Value
		End Set
	End Property
	Private Property SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
		Get
			SAFConnect = mSAFConnect
		End Get
		Set(value As ISAFConnect)
			mSAFConnect = value
			' Only the first assignment creates and configures mData. Later assignments replace
			' mSAFConnect, but mData keeps the connection it was given first. InitFields must run
			' after mData exists, because it writes into mData.Fields and mData.Query.
			If mData Is Nothing Then
				mData = mSAFConnect.GetISAFObjectImpl()
				mData.Parent = Me
				mData.SAFConnect = mSAFConnect
				Call InitFields()
			End If
		End Set
	End Property
	''' <summary>
	''' Stored here separately from mData.Parent, which is always this wrapper.
	''' </summary>
	Private Property Parent() As ISAFObject Implements ISAFObject.Parent
		Get
			Parent = mParent
		End Get
		Set(value As ISAFObject)
			mParent = value
		End Set
	End Property
End Class
