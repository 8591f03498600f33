' Acts as the COM-visible report object: it wraps a generic object obtained from the connection
' (mData) and passes most interface calls through to it, adding behaviour only where this report
' needs it. Assigning SAFConnect must come first, because that setter creates mData and builds the
' field schema; the other members dereference mData or mSAFConnect. Execute handles AfterUpdate
' (rounding the report's row values) and UpdateTableStruc (a one-off data migration) locally and
' hands any other name to mData. Delete is blocked for certified records, and Attributes answers a
' few keys itself. Option Compare Text makes string comparisons here, such as Select Case name and
' the "Update_View" test, case-insensitive.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions.SAFServFunctions

'Decision object
<ProgId("FPReport_NET.FPReport"), ComVisible(True), ComDefaultInterface(GetType(ISAFObject)), ClassInterface(ClassInterfaceType.None)> _
Public Class FPReport
    Implements ISAFObject

     ''' <summary>
     ''' Connection set through the SAFConnect property; used for SQL execution, option lookup,
     ''' message translation and creating parameter objects.
     ''' </summary>
     Private mSAFConnect As ISAFConnect
     ''' <summary>
     ''' Inner object that does the real record work; stays Nothing until SAFConnect is first
     ''' assigned.
     ''' </summary>
     Private mData As ISAFObject

''' <summary>
''' Runs before mData.Delete; when the current record's ISCertified value converts to True, it
''' raises an error, so the caller's Delete fails and the base delete is never reached.
''' </summary>
private Sub OnDelete()
     
   If mData.Field("ISCertified") Then
     Err.Clear()
     Err.Source = "SAFServer"
     ' The message is looked up through the connection's parent, so the text follows the
     ' configured language.
     Err.Description = mSAFConnect.Parent.Translate("Err_DeleteCertifiedDoc", SAFLanguageEnum.WRRCode, SAFLanguageEnum.CMCode)
     Err.Raise(&H80040264, Err.Source)
   End If
     
End Sub

''' <summary>
''' Has no body, so Update goes straight on to mData.Update.
''' </summary>
Private Sub OnUpdate()

End Sub

Function MakeReport(ByRef pParams as ISAFParams)
    
End Function

''' <summary>
''' Rounds all eleven value columns to whole numbers for the rows of the report whose ID is in the
''' parameters, then returns Nothing.
''' </summary>
Function AfterUpdate(ByRef pParams as ISAFParams )
	dim vResult as object
	
	vResult = nothing
	
	' The ID text passes through Val before CLng, so "42" gives 42, "12abc" gives 12 and
	' non-numeric text gives 0.
	mSAFConnect.ExecuteSQL("UPDATE FPReportRow SET Col1Value=round(Col1Value, 0), Col2Value=round(Col2Value, 0), Col3Value=round(Col3Value, 0), Col4Value=round(Col4Value, 0), Col5Value=round(Col5Value, 0), Col6Value=round(Col6Value, 0), Col7Value=round(Col7Value, 0), Col8Value=round(Col8Value, 0), Col9Value=round(Col9Value, 0), Col10Value=round(Col10Value, 0), Col11Value=round(Col11Value, 0) WHERE IDFPReport=" & CLng(Val(ParamsValue(pParams, "ID", "1"))), SQLExecuteEnum.OpenForwardOnly)
	' Applies the same rounding to custom rows, found through the FPReportRow IDs that belong to
	' the same report; it uses the same ID expression as the statement above.
	mSAFConnect.ExecuteSQL("UPDATE FPReportCustomRow SET Col1Value=round(Col1Value, 0), Col2Value=round(Col2Value, 0), Col3Value=round(Col3Value, 0), Col4Value=round(Col4Value, 0), Col5Value=round(Col5Value, 0), Col6Value=round(Col6Value, 0), Col7Value=round(Col7Value, 0), Col8Value=round(Col8Value, 0), Col9Value=round(Col9Value, 0), Col10Value=round(Col10Value, 0), Col11Value=round(Col11Value, 0) WHERE IDFPReportRow IN(SELECT ID FROM FPReportRow WHERE IDFPReport=" & CLng(Val(ParamsValue(pParams, "ID", "1"))) & ")", SQLExecuteEnum.NoReturn)
    
	AfterUpdate=vResult
End Function

''' <summary>
''' Runs a data migration before delegating: only when the stored LastStrucChange option is nonzero
''' and below 41418, and the Action parameter is "Update_View", does it rewrite EndPeriod.
''' </summary>
Function UpdateTableStruc( ByRef pParams As ISAFParams )
	dim vResult as Object
	dim lVersion as integer
	
	vResult = Nothing
	'
	lVersion = mSAFConnect.GetOption(0, "Database", "LastStrucChange", 0, False)

	If lVersion <> 0 And lVersion < 41418 Then
		if CStr(ParamsValue(pParams,"Action")) = "Update_View" Then
			' Sets EndPeriod to the last day of the record's year, so YearNum 2020 yields
			' 2020-12-31; rows whose EndPeriod casts to a bigint of 2 or more, or whose YearNum is
			' not positive, are left unchanged.
			mSAFConnect.ExecuteSQL("update FPReport" & vbCrLf & _
						"set EndPeriod=cast(cast(YearNum as nvarchar)+'-12-31T00:00:00' as datetime)" & vbCrLf & _
						"where cast(EndPeriod as bigint)<2 and YearNum>0", SQLExecuteEnum.OpenKeyset)
		End If
	End If

	'Other Istances
	mData.Execute("UpdateTableStruc", pParams)

	UpdateTableStruc = vResult
End Function

''' <summary>
''' Dispatches a named action. When no parameters are passed, it creates an empty set and, for a
''' nonzero pID, stores it as "ID"; because Params is ByRef, the caller's variable receives that new
''' object.
''' </summary>
Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef Params As SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute

   If Params Is Nothing Then
      Params = mSAFConnect.Parent.newISAFParams()
      If pID<>0 Then
         ParamsValue(Params, "ID", "1") = pID
      End If
   End If
	
    Select Case name
        Case "AfterUpdate"
            ISAFObject_Execute = AfterUpdate(Params)
        Case "UpdateTableStruc"
			ISAFObject_Execute = UpdateTableStruc(Params)
        ' Any other name, MakeReport included, is forwarded to mData, so this class's own
        ' MakeReport is not reached through this path.
        Case Else
            ISAFObject_Execute = mData.Execute(name, Params)

   End Select
   
End Function

''' <summary>
''' Rebuilds the schema on mData from scratch: scalar columns first, then three object fields that
''' tie this record to its rows, its description and its user through the ID columns defined above
''' them.
''' </summary>
private sub InitFields()
	dim newField as ISAFField
	dim fields as ISAFFields
	
	fields=mData.Fields
	fields.Clear()
	
	newField=fields.newField()
	with newField
		.Name = "ID"
		.FType = SAFDataType.SAFLong
		.Attributes(ISAFFieldAttributeEnum.FACalculated) = true	'Campo Calcolato
		.Attributes(ISAFFieldAttributeEnum.FAVolatile) = true	'Campo Valorizzato Automaticamente
		.IndexType = IndexTypeEnum.PrimaryIndex
	end with
	fields.Add(newField)
	
	newField=fields.newField()
	with newField
		.Name = "SYS_FLAGS"
		.FType = SAFDataType.SAFInteger
		.Attributes(ISAFFieldAttributeEnum.FAVolatile) = true	'Campo Valorizzato Automaticamente
	end with
	fields.Add(newField)
	
	newField=fields.newField()
	with newField
		.Name = "YEARNUM"
		.FType = SAFDataType.SAFInteger
		.Attributes(ISAFFieldAttributeEnum.FARequired) = true	'Campo Obbligatorio
	end with
	fields.Add(newField)
	
	newField=fields.newField()
	with newField
		.Name = "REPORTYEAR"
		.FType = SAFDataType.SAFInteger
		.Attributes(ISAFFieldAttributeEnum.FARequired) = true	'Campo Obbligatorio
	end with
	fields.Add(newField)

	newField=fields.newField()
	with newField
		.Name = "ISCERTIFIED"
		.FType = SAFDataType.SAFBoolean
		.Attributes(ISAFFieldAttributeEnum.FARequired) = true	'Campo Obbligatorio
	end with
	fields.Add(newField)

	newField=fields.newField()
	with newField
		.Name = "EXTRASNUM"
		.FType = SAFDataType.SAFLong
		.Attributes(ISAFFieldAttributeEnum.FARequired) = true	'Campo Obbligatorio
	end with
	fields.Add(newField)

	newField=fields.newField()
	with newField
		.Name = "ENDPERIOD"
		.FType = SAFDataType.SAFDatetime
		.Attributes(ISAFFieldAttributeEnum.FARequired) = true	'Campo Obbligatorio
	end with
	fields.Add(newField)

	newField=fields.newField()
	with newField
		.Name = "COMMENT"
		.FType = SAFDataType.SAFString
		.Size   = 127
		.Attributes(ISAFFieldAttributeEnum.FANull) = true		'Campo Non Vuoto
		.Attributes(ISAFFieldAttributeEnum.FARequired) = true	'Campo Obbligatorio
	end with
	fields.Add(newField)

	newField=fields.newField()
	with newField
		.Name = "IDFRDESCRIPTION"
		.FType = SAFDataType.SAFLong
		.Attributes(ISAFFieldAttributeEnum.FAVolatile) = true	'Campo Valorizzato Automaticamente
		.Attributes(ISAFFieldAttributeEnum.FARelated) = true	'Campo Relazionato
	end with
	fields.Add(newField)

	newField=fields.newField()
	with newField
		.Name = "IDSAFUSER"
		.FType = SAFDataType.SAFLong
		.Attributes(ISAFFieldAttributeEnum.FAVolatile) = true	'Campo Valorizzato Automaticamente
		.Attributes(ISAFFieldAttributeEnum.FARelated) = true	'Campo Relazionato
	end with
	fields.Add(newField)

	' Child rows: LinkQuery's placeholder is paired through LinkProperty with this object's ID,
	' and the link is marked dependent and kept local.
	newField=fields.newField()
	with newField
		.Name = "FPREPORTROW"
		.FType = SAFDataType.SAFObject
		.LinkObject = "FPREPORTROW"
		.LinkAttributes = LinkAttributeEnum.LADependent OR LinkAttributeEnum.LAKeepLocal
		.LinkQuery = "IDFPREPORT=<?>"
		with .LinkProperty
			.Name = "IDFPREPORT"
			.Value = "ID"
		end with
	end with
	fields.Add(newField)

	' Related lookup record, joined by matching its ID to this record's IDFRDESCRIPTION.
	newField=fields.newField()
	with newField
		.Name = "FRDESCRIPTION"
		.FType = SAFDataType.SAFObject
		.LinkObject = "FRDESCRIPTION"
		.LinkAttributes = LinkAttributeEnum.LARelated
		.LinkQuery = "ID=<?>"
		with .LinkProperty
			.Name = "ID"
			.Value = "IDFRDESCRIPTION"
		end with
	end with
	fields.Add(newField)

	' Related user record, joined by matching its ID to IDSAFUSER.
	newField=fields.newField()
	with newField
		.Name = "SAFUSER"
		.FType = SAFDataType.SAFObject
		.LinkObject = "SAFUSER"
		.LinkAttributes = LinkAttributeEnum.LARelated
		.LinkQuery = "ID=<?>"
		with .LinkProperty
			.Name = "ID"
			.Value = "IDSAFUSER"
		end with
	end with
	fields.Add(newField)

	' The whole FPREPORT table is the base query; filtering is left to Filter, Order and Find.
	mData.Query = "SELECT * FROM FPREPORT"
end sub

Private ReadOnly Property ISAFObject_SAFType() As String Implements ISAFObject.SAFType
	Get
		' Type name reported to the framework for this object.
		ISAFObject_SAFType = "FPReport"
	End Get
End Property

Private Function ISAFObject_Init() As Boolean Implements ISAFObject.Init
	ISAFObject_Init = mData.Init()
End Function

Private Function ISAFObject_AddNew() As Boolean Implements ISAFObject.AddNew
	ISAFObject_AddNew = mData.AddNew()
End Function

''' <summary>
''' OnUpdate always runs before the inner Update.
''' </summary>
Private Function ISAFObject_Update() As Boolean Implements ISAFObject.Update
	OnUpdate()
	
   ISAFObject_Update = mData.Update()
	
End Function

Private Function ISAFObject_CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
	ISAFObject_CancelUpdate = mData.CancelUpdate()
End Function

''' <summary>
''' OnDelete may raise before mData.Delete is called, which stops certified records from being
''' deleted.
''' </summary>
Private Function ISAFObject_Delete() As Boolean Implements ISAFObject.Delete
    
  OnDelete()
   
   ISAFObject_Delete = mData.Delete()
    
End Function

Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
	ISAFObject_Move = mData.Move(off, start)
End Function

Private Function ISAFObject_FirstRec() As Boolean Implements ISAFObject.FirstRec
	ISAFObject_FirstRec = mData.FirstRec()
End Function

Private Function ISAFObject_LastRec() As Boolean Implements ISAFObject.LastRec
	ISAFObject_LastRec = mData.LastRec()
End Function

Private Function ISAFObject_PrevRec() As Boolean Implements ISAFObject.PrevRec
	ISAFObject_PrevRec = mData.PrevRec()
End Function

Private Function ISAFObject_NextRec() As Boolean Implements ISAFObject.NextRec
	ISAFObject_NextRec = mData.NextRec()
End Function

Private ReadOnly Property ISAFObject_Count() As Integer Implements ISAFObject.Count
	Get
		ISAFObject_Count = mData.Count
	End Get
End Property

Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
	ISAFObject_Requery = mData.Requery(memberQuery, deep, localQuery)
End Function

Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = Nothing) As Boolean Implements ISAFObject.Find
	ISAFObject_Find = mData.Find(vFind, direction)
End Function

Private Function ISAFObject_ChangeStructure(ByVal newFields As SAFTypeLibNET.ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
	ISAFObject_ChangeStructure = mData.ChangeStructure(newFields)
End Function

Private ReadOnly Property ISAFObject_LinkProperty() As SAFTypeLibNET.ISAFProperty Implements ISAFObject.LinkProperty
	Get
		ISAFObject_LinkProperty = mData.LinkProperty
	End Get
End Property

Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
	ISAFObject_GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
End Function

Private ReadOnly Property ISAFObject_Fields() As SAFTypeLibNET.ISAFFields Implements ISAFObject.Fields
	Get
		ISAFObject_Fields = mData.Fields
	End Get
End Property

''' <summary>
''' Reading passes straight through. Writing splits three ways: object references other than strings
''' go through the property set, dotted names go to a linked object, and plain values go through
''' let_Field.
''' </summary>
Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
    Get
        ISAFObject_Field = mData.Field(pIndex)
    End Get
    Set(ByVal RHS As Object)
        If IsReference(RHS) AndAlso Not TypeOf RHS Is String Then
            mData.Field(pIndex) = RHS
        Else
            ' InStr gives the first dot's position, and any nonzero position counts as True.
            If InStr(1, pIndex, ".", CompareMethod.Binary) Then
                ' Before writing through a link, the multiple-property attribute is turned on in
                ' mData.
                mData.let_Attributes(ISAFObjectAttributeEnum.OAMultipleProp, True)
                Dim ind As Integer, obj As ISAFObject
                ind = InStr(1, pIndex, ".", CompareMethod.Binary)
                ' For "SAFUSER.Name" the dot is at 8, so the linked object comes from field
                ' "SAFUSER" and the remainder "Name" is set on it; only the first dot splits, so
                ' any further dots stay in the remainder.
                obj = mData.Field(Left(pIndex, ind - 1))
                obj.Field(Mid(pIndex, ind + 1)) = RHS
            Else
                mData.let_Field(pIndex, RHS)
            End If
        End If
    End Set
End Property

Private Property ISAFObject_Order() As String Implements ISAFObject.Order
	Get
		ISAFObject_Order = mData.Order
	End Get
	Set(ByVal vData As String)
		mData.Order = vData
	End Set
End Property

Private Property ISAFObject_Filter() As String Implements ISAFObject.Filter
	Get
		ISAFObject_Filter = mData.Filter
	End Get
	Set(ByVal vData As String)
		mData.Filter = vData
	End Set
End Property

Private Property ISAFObject_Query() As String Implements ISAFObject.Query
	Get
		ISAFObject_Query = mData.Query
	End Get
	Set(ByVal vData As String)
		mData.Query = vData
	End Set
End Property

Private ReadOnly Property ISAFObject_BOF() As Boolean Implements ISAFObject.BOF
	Get
		ISAFObject_BOF = mData.BOF
	End Get
End Property

Private ReadOnly Property ISAFObject_EOF() As Boolean Implements ISAFObject.EOF
	Get
		ISAFObject_EOF = mData.EOF
	End Get
End Property

''' <summary>
''' On failure, caches mData's error description for Attributes(OAErrorDescription) to return.
''' Otherwise it returns True both at EOF and on a current record.
''' </summary>
Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
	Get
		Dim vResult As Boolean
		
		vResult = mData.IsValid
		If vResult = False Then
			mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.OAErrorDescription)
			ISAFObject_IsValid = False
			Exit Property
		End If
		
		If mData.EOF Then
			ISAFObject_IsValid = True
			Exit Property
		End If
		
		ISAFObject_IsValid = vResult
	End Get
End Property

Private Property ISAFObject_Bookmark() As Object Implements ISAFObject.Bookmark
	Get
		ISAFObject_Bookmark = mData.Bookmark
	End Get
	Set(ByVal vData As Object)
		mData.Bookmark = vData
	End Set
End Property

''' <summary>
''' Answers sort order, delete link, error description, file and system flags and help context
''' locally; any other index comes from mData.
''' </summary>
Private Property ISAFObject_Attributes(ByVal index As SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
    Get
        Dim pParams As ISAFParams

        Select Case index
            Case ISAFObjectAttributeEnum.OARecordSortOrder
                ' Builds a new parameter set on each call that names ID as both the clustered and
                ' the primary key.
                pParams = mSAFConnect.Parent.newISAFParams()
                ParamsValue(pParams, "Clustered") = "ID"
                ParamsValue(pParams, "Primary") = "ID"
                ISAFObject_Attributes = pParams
                Exit Property

            Case ISAFObjectAttributeEnum.OADeleteLink
                ' A one-row, three-column array: the dependent table, its column that refers to
                ' this report, and False.
                Dim c_FPReportRow(0, 2) As Object
                c_FPReportRow(0, 0) = "FPReportRow"
                c_FPReportRow(0, 1) = "IDFPREPORT"
                c_FPReportRow(0, 2) = False
                ISAFObject_Attributes = c_FPReportRow
                Exit Property

            Case ISAFObjectAttributeEnum.OAErrorDescription
                ' Empty until IsValid has failed at least once; after that it holds the most
                ' recent failure message.
                ISAFObject_Attributes = mErrorDescription
                Exit Property
            Case ISAFObjectAttributeEnum.OAIsFile
                ISAFObject_Attributes = False
                Exit Property
            Case ISAFObjectAttributeEnum.OAIsSystemObject
                ISAFObject_Attributes = False
                Exit Property
            Case ISAFObjectAttributeEnum.OAHelpContext
                ISAFObject_Attributes = 3101
                Exit Property
            Case Else
                ISAFObject_Attributes = mData.Attributes(index)
        End Select
    End Get
    Set(ByVal RHS As Object)
        ' Uses the same reference-versus-value split as the Field setter.
        If IsReference(RHS) AndAlso Not TypeOf RHS Is String Then
            mData.Attributes(index) = RHS
        Else
            mData.let_Attributes(index, RHS)
        End If
    End Set
End Property

Private Property ISAFObject_Tag() As Object Implements ISAFObject.Tag
	Get
		ISAFObject_Tag = mData.Tag
	End Get
	Set(ByVal vData As Object)
		mData.Tag = vData
	End Set
End Property

''' <summary>
''' The first assignment creates mData, sets this wrapper as its parent, hands it the connection and
''' builds the fields. Later assignments only replace mSAFConnect, so mData keeps the connection it
''' was given first.
''' </summary>
Private Property ISAFObject_SAFConnect() As SAFTypeLibNET.ISAFConnect Implements ISAFObject.SAFConnect
	Get
		ISAFObject_SAFConnect = mSAFConnect
	End Get
	Set(ByVal vData As SAFTypeLibNET.ISAFConnect)
		mSAFConnect = vData
		if mData is nothing then
			mData = mSAFConnect.GetISAFObjectImpl()
			mData.Parent = Me
			mData.SAFConnect = mSAFConnect
			InitFields()
		end if
	End Set
End Property

''' <summary>
''' Filled only by IsValid and read only by Attributes(OAErrorDescription).
''' </summary>
Private mErrorDescription As String=""

 ''' <summary>
 ''' Parent of this wrapper, stored here; it is separate from mData.Parent, which the SAFConnect
 ''' setter points at this object.
 ''' </summary>
 Private mParent As ISAFObject

 Private Property ISAFObject_Parent() As ISAFObject Implements ISAFObject.Parent
   Get
     ISAFObject_Parent = mParent
   End Get
   Set(ByVal vData As ISAFObject)
     mParent = vData
   End Set
 End Property
End Class
