' Stand-in for the SAF server's generic data object: what ISAFConnect.GetISAFObjectImpl gives and
' each business object wraps as mData. Part of the plain server replacement (see SAFServer.vb): it
' holds the declared fields, reads the rows of its table from SQLite, moves through them as an ADO
' recordset does, and writes them back.
Namespace Mellaria.SAF.Host

    Public Class SAFData
        Implements ISAFObject

        ' The template places that the data object itself acts on.
        Private Const IndexDefinition As ISAFObjectAttributeEnum = ISAFObjectAttributeEnum.ISAFObjectIndexes
        Private Const SaveLinks As ISAFObjectAttributeEnum = ISAFObjectAttributeEnum.saObjAttCanCascadeUpdate
        Private Const ErrorText As ISAFObjectAttributeEnum = ISAFObjectAttributeEnum.OAErrorDescription
        Private Const Key As String = "ID"

        ''' <summary>
        ''' The kind of column, the hundreds of a SAFDataType value.
        ''' </summary>
        Private Enum ColumnKind
            WholeNumber = 1 : Amount = 2 : Text = 3 : LongText = 4 : Flag = 5 : DateTime = 6
        End Enum

        Private mConnect As SAFConnection
        Private mFields As New SAFFields()
        ' Binds the <?> of a link's query to the linking row's value.
        Private ReadOnly mLink As New SAFProperty()
        Private ReadOnly mAttributes As New Dictionary(Of ISAFObjectAttributeEnum, Object) From {{ErrorText, ""}}
        ' The linked objects read from the current row, by link field.
        Private ReadOnly mLinked As New Dictionary(Of String, ISAFObject)(StringComparer.OrdinalIgnoreCase)
        Private mRows As New List(Of Dictionary(Of String, Object))
        Private mPos As Integer
        ' The row being edited, or Nothing; mIsNew when AddNew started it.
        Private mEdit As Dictionary(Of String, Object)
        Private mIsNew As Boolean

        Friend Sub New(ByVal connection As SAFConnection)
            mConnect = connection
        End Sub

        Friend Shared Function IsEmpty(ByVal value As Object) As Boolean
            Return value Is Nothing OrElse IsDBNull(value)
        End Function

        ''' <summary>
        ''' The fields of an index entry of the index definition: Field_1 … Field_n.
        ''' </summary>
        Friend Shared Function IndexFields(ByVal index As SAFParams) As List(Of String)
            Dim fields As New List(Of String)
            Do While index.ParamsValue("Field_" & (fields.Count + 1)) IsNot Nothing
                fields.Add(CStr(index.ParamsValue("Field_" & (fields.Count + 1))))
            Loop
            Return fields
        End Function

        Private Shared Function Kind(ByVal field As SAFField) As ColumnKind
            Return CType(CInt(field.FType) \ 100, ColumnKind)
        End Function

        Private ReadOnly Property Stored As IEnumerable(Of SAFField)
            Get
                Return mFields.Items.Where(Function(f) Not f.IsLink)
            End Get
        End Property

        ''' <summary>
        ''' The table that the query ("SELECT * FROM X") names.
        ''' </summary>
        Private ReadOnly Property Table As String
            Get
                Return Regex.Match(Query, "\bFROM\s+(\w+)", RegexOptions.IgnoreCase).Groups(1).Value
            End Get
        End Property

        Private ReadOnly Property Row As Dictionary(Of String, Object)
            Get
                If mEdit IsNot Nothing Then Return mEdit
                If BOF OrElse EOF Then Throw New InvalidOperationException("There is no current row.")
                Return mRows(mPos)
            End Get
        End Property

        ''' <summary>
        ''' Reads the rows of the query, with the filter and order added, and stands on the first.
        ''' </summary>
        Private Function Load() As Boolean
            Dim sql As String = Query
            If Filter <> "" Then sql &= " WHERE " & Filter.Replace("<?>", "@p0")
            If Order <> "" Then sql &= " ORDER BY " & Order
            mRows = mConnect.Rows(sql, mLink.Value)
            For Each loaded As Dictionary(Of String, Object) In mRows
                For Each f As SAFField In Stored
                    Dim value As Object = Nothing
                    If loaded.TryGetValue(f.Name, value) Then loaded(f.Name) = FromStore(f, value)
                Next
            Next
            MoveTo(0)
            Return True
        End Function

        Private Shared Function FromStore(ByVal field As SAFField, ByVal value As Object) As Object
            Dim moment As Date
            If IsEmpty(value) Then Return value
            If Kind(field) = ColumnKind.Flag Then Return CBool(value)
            If Kind(field) = ColumnKind.DateTime AndAlso TypeOf value Is String AndAlso
               Date.TryParse(CStr(value), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, moment) Then Return moment
            Return value
        End Function

        Private Shared Function EmptyValue(ByVal field As SAFField) As Object
            Select Case Kind(field)
                Case ColumnKind.WholeNumber : Return 0
                Case ColumnKind.Amount : Return 0.0
                Case ColumnKind.Text, ColumnKind.LongText : Return ""
                Case ColumnKind.Flag : Return False
                Case Else : Return DBNull.Value
            End Select
        End Function

        Private Shared Function ColumnType(ByVal field As SAFField) As String
            Select Case Kind(field)
                Case ColumnKind.WholeNumber : Return "INTEGER"
                Case ColumnKind.Amount : Return "REAL"
                Case ColumnKind.Text : Return If(field.Size > 0, "VARCHAR(" & field.Size & ")", "TEXT")
                Case ColumnKind.LongText : Return "TEXT"
                Case ColumnKind.Flag : Return "BOOLEAN"
                Case Else : Return "DATETIME"
            End Select
        End Function

        ''' <summary>
        ''' Drops any pending edit and stands on row pos, or before the first or after the last.
        ''' </summary>
        Private Function MoveTo(ByVal pos As Integer) As Boolean
            mEdit = Nothing
            mIsNew = False
            mLinked.Clear()
            mPos = Math.Max(-1, Math.Min(pos, mRows.Count))
            Return Not (BOF OrElse EOF)
        End Function

        Private Function IndexOf(ByVal bookmark As Object) As Integer
            Dim found As Integer = mRows.FindIndex(Function(r) Convert.ToString(r(Key)) = Convert.ToString(bookmark))
            Return If(found < 0, mRows.Count, found)
        End Function

        ''' <summary>
        ''' The business object that a link field names, made by the server and opened on the rows whose
        ''' LinkQuery holds with <?> bound to this row's value of the field that LinkProperty.Value names.
        ''' </summary>
        Private Function Linked(ByVal field As SAFField) As ISAFObject
            Dim obj As ISAFObject = Nothing
            If Not mLinked.TryGetValue(field.Name, obj) Then
                obj = mConnect.Server.CreateObject(field.LinkObject)
                If obj IsNot Nothing Then
                    obj.Parent = Parent
                    obj.LinkProperty.Name = field.LinkProperty.Name
                    obj.LinkProperty.Value = Me.Field(CStr(field.LinkProperty.Value))
                    obj.Filter = field.LinkQuery
                    obj.Init()
                End If
                mLinked(field.Name) = obj
            End If
            Return obj
        End Function

        ''' <summary>
        ''' Inserts or updates the edited row; the store gives a new row its ID. Returns the row's ID.
        ''' </summary>
        Private Function Save() As Object
            Dim names As New List(Of String)
            Dim values As New List(Of Object)
            For Each f As SAFField In Stored
                Dim value As Object = Nothing
                mEdit.TryGetValue(f.Name, value)
                If mIsNew AndAlso String.Equals(f.Name, Key, StringComparison.OrdinalIgnoreCase) AndAlso (IsEmpty(value) OrElse Convert.ToInt64(value) = 0) Then Continue For
                names.Add(f.Name)
                values.Add(value)
            Next
            If mIsNew Then
                mConnect.Command("INSERT INTO " & Table & " (" & String.Join(", ", names) & ") VALUES (" &
                                 String.Join(", ", names.Select(Function(n, i) "@p" & i)) & ")", values.ToArray()).ExecuteNonQuery()
                mEdit(Key) = mConnect.Command("SELECT last_insert_rowid()").ExecuteScalar()
                mRows.Add(mEdit)
                mPos = mRows.Count - 1
            Else
                values.Add(mRows(mPos)(Key))
                mConnect.Command("UPDATE " & Table & " SET " & String.Join(", ", names.Select(Function(n, i) n & " = @p" & i)) &
                                 " WHERE " & Key & " = @p" & names.Count, values.ToArray()).ExecuteNonQuery()
                mRows(mPos) = mEdit
            End If
            Dim id As Object = mEdit(Key)
            mEdit = Nothing
            mIsNew = False
            Return id
        End Function

        ''' <summary>
        ''' Creates the table from the stored fields, or adds the columns it lacks, then the indexes of
        ''' the business object's index definition: U_… and I_… entries with Field_1 … Field_n, unique
        ''' where Unique is True.
        ''' </summary>
        Private Function UpdateTableStruc() As Boolean
            Dim indexes As SAFParams = If(Parent Is Nothing, Nothing, TryCast(Parent.Attributes(IndexDefinition), SAFParams))
            Dim primary As String = If(indexes Is Nothing, Key, Convert.ToString(indexes.ParamsValue("Primary")))
            Dim columns As New HashSet(Of String)(mConnect.Rows("PRAGMA table_info(" & Table & ")").Select(Function(c) CStr(c("name"))), StringComparer.OrdinalIgnoreCase)
            Dim missing As List(Of String) = Stored.Where(Function(f) Not columns.Contains(f.Name)).Select(
                Function(f) f.Name & " " & ColumnType(f) & If(String.Equals(f.Name, primary, StringComparison.OrdinalIgnoreCase), " PRIMARY KEY", "")).ToList()
            If columns.Count = 0 Then
                mConnect.Command("CREATE TABLE " & Table & " (" & String.Join(", ", missing) & ")").ExecuteNonQuery()
            Else
                For Each column As String In missing
                    mConnect.Command("ALTER TABLE " & Table & " ADD COLUMN " & column).ExecuteNonQuery()
                Next
            End If
            If indexes IsNot Nothing Then
                For Each name As String In indexes.Keys
                    Dim fields As List(Of String) = IndexFields(indexes.Item(name))
                    If fields.Count > 0 Then
                        mConnect.Command("CREATE " & If(CBool(indexes.Item(name).ParamsValue("Unique")), "UNIQUE ", "") & "INDEX IF NOT EXISTS " &
                                         name & " ON " & Table & " (" & String.Join(", ", fields) & ")").ExecuteNonQuery()
                    End If
                Next
            End If
            Return True
        End Function

        Private Shared Function Matches(ByVal value As Object, ByVal op As String, ByVal wanted As String) As Boolean
            If IsEmpty(value) Then Return False
            If op = "LIKE" Then Return Convert.ToString(value) Like wanted.Replace("%", "*").Replace("_", "?")
            Dim order As Integer
            If IsNumeric(value) AndAlso IsNumeric(wanted) Then
                order = CDbl(value).CompareTo(CDbl(wanted))
            Else
                order = String.Compare(Convert.ToString(value), wanted, StringComparison.OrdinalIgnoreCase)
            End If
            Select Case op
                Case "=" : Return order = 0
                Case "<>" : Return order <> 0
                Case "<" : Return order < 0
                Case ">" : Return order > 0
                Case "<=" : Return order <= 0
                Case Else : Return order >= 0
            End Select
        End Function

        Public ReadOnly Property SAFType As String Implements ISAFObject.SAFType
            Get
                Return Table
            End Get
        End Property

        ''' <summary>
        ''' False, with the message kept as the error text, when a required field of the current row is
        ''' empty (Nothing or DBNull). With no current row there is nothing to check.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean Implements ISAFObject.IsValid
            Get
                If mEdit Is Nothing AndAlso (BOF OrElse EOF) Then Return True
                For Each f As SAFField In Stored
                    Dim value As Object = Nothing
                    If f.Required AndAlso (Not Row.TryGetValue(f.Name, value) OrElse IsEmpty(value)) Then
                        mAttributes(ErrorText) = mConnect.Parent.Translate(f.Name) & mConnect.Parent.Translate("Err_MustHaveAValue")
                        Return False
                    End If
                Next
                Return True
            End Get
        End Property

        ''' <summary>
        ''' UpdateTableStruc builds the table; any other action gives Nothing.
        ''' </summary>
        Public Function Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
            If String.Equals(name, "UpdateTableStruc", StringComparison.OrdinalIgnoreCase) Then Return UpdateTableStruc()
            Return Nothing
        End Function

        Public Function Init() As Boolean Implements ISAFObject.Init
            Return Load()
        End Function

        Public Function AddNew() As Boolean Implements ISAFObject.AddNew
            mLinked.Clear()
            mEdit = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each f As SAFField In Stored
                mEdit(f.Name) = EmptyValue(f)
            Next
            mIsNew = True
            Return True
        End Function

        ''' <summary>
        ''' Saves the edited row once the business object (Parent) finds it valid, then calls its
        ''' Execute("AfterUpdate") with the row's ID. After a dotted write it also saves the linked
        ''' objects through their own Update.
        ''' </summary>
        Public Function Update() As Boolean Implements ISAFObject.Update
            Dim owner As ISAFObject = If(Parent, Me)
            Dim saved As Object = Nothing
            If mEdit IsNot Nothing Then
                If Not owner.IsValid Then Return False
                Try
                    saved = Save()
                Catch ex As SqliteException
                    mAttributes(ErrorText) = ex.Message
                    Return False
                End Try
            End If
            If CBool(Attributes(SaveLinks)) Then
                mAttributes(SaveLinks) = False
                For Each obj As ISAFObject In mLinked.Values
                    If obj IsNot Nothing AndAlso Not obj.EOF AndAlso Not obj.Update() Then Return False
                Next
            End If
            If saved IsNot Nothing Then owner.Execute("AfterUpdate", Nothing, CInt(saved))
            Return True
        End Function

        Public Function CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
            mEdit = Nothing
            mIsNew = False
            Return True
        End Function

        Public Function Delete() As Boolean Implements ISAFObject.Delete
            If mIsNew Then Return CancelUpdate()
            If BOF OrElse EOF Then Return False
            mConnect.Command("DELETE FROM " & Table & " WHERE " & Key & " = @p0", mRows(mPos)(Key)).ExecuteNonQuery()
            mRows.RemoveAt(mPos)
            MoveTo(mPos)
            Return True
        End Function

        Public Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
            Return MoveTo(If(start Is Nothing, mPos, IndexOf(start)) + off)
        End Function

        Public Function FirstRec() As Boolean Implements ISAFObject.FirstRec
            Return MoveTo(0)
        End Function

        Public Function LastRec() As Boolean Implements ISAFObject.LastRec
            Return MoveTo(mRows.Count - 1)
        End Function

        Public Function PrevRec() As Boolean Implements ISAFObject.PrevRec
            Return MoveTo(mPos - 1)
        End Function

        Public Function NextRec() As Boolean Implements ISAFObject.NextRec
            Return MoveTo(mPos + 1)
        End Function

        Public ReadOnly Property Count As Integer Implements ISAFObject.Count
            Get
                Return mRows.Count
            End Get
        End Property

        ''' <summary>
        ''' Reads the rows again; the stand-in has no member, deep or local queries to tell apart.
        ''' </summary>
        Public Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
            Return Load()
        End Function

        ''' <summary>
        ''' Stands on the first row that meets "field operator value" (=, &lt;&gt;, &lt;, &gt;, &lt;=, &gt;=
        ''' or LIKE with * or %), or after the last when none does. Every direction name is 0: forward
        ''' from the first row.
        ''' </summary>
        Public Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = 0) As Boolean Implements ISAFObject.Find
            Dim criteria As Match = Regex.Match(vFind, "^\s*(\w+)\s*(<>|<=|>=|=|<|>|LIKE)\s*(.*?)\s*$", RegexOptions.IgnoreCase)
            If Not criteria.Success Then Throw New ArgumentException("Find takes ""field operator value"": " & vFind)
            Dim wanted As String = criteria.Groups(3).Value
            If wanted.Length >= 2 AndAlso wanted.StartsWith("'") AndAlso wanted.EndsWith("'") Then wanted = wanted.Substring(1, wanted.Length - 2).Replace("''", "'")
            For i As Integer = 0 To mRows.Count - 1
                Dim value As Object = Nothing
                If mRows(i).TryGetValue(criteria.Groups(1).Value, value) AndAlso Matches(value, criteria.Groups(2).Value.ToUpperInvariant(), wanted) Then Return MoveTo(i)
            Next
            MoveTo(mRows.Count)
            Return False
        End Function

        Public Function ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
            mFields = CType(newFields, SAFFields)
            Return True
        End Function

        Public ReadOnly Property LinkProperty As ISAFProperty Implements ISAFObject.LinkProperty
            Get
                Return mLink
            End Get
        End Property

        ''' <summary>
        ''' As ADO's GetRows: a (field, row) array of up to rows rows from the current row, or from the
        ''' start bookmark, on; the row after the last one read is then current. fields is a name or an
        ''' array of names, all stored fields when omitted. The stand-in has no bookmark column to add.
        ''' </summary>
        Public Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
            If start IsNot Nothing Then Bookmark = start
            Dim names As String()
            If fields Is Nothing Then
                names = If(Stored.Any(), Stored.Select(Function(f) f.Name), If(mRows.Count > 0, mRows(0).Keys, New String() {})).ToArray()
            ElseIf TypeOf fields Is String Then
                names = {CStr(fields)}
            Else
                names = CType(fields, IEnumerable).Cast(Of Object).Select(Function(f) CStr(f)).ToArray()
            End If
            Dim first As Integer = Math.Max(mPos, 0)
            Dim taken As Integer = Math.Max(0, mRows.Count - first)
            If rows >= 0 Then taken = Math.Min(taken, rows)
            Dim result(names.Length - 1, taken - 1) As Object
            For r As Integer = 0 To taken - 1
                For c As Integer = 0 To names.Length - 1
                    Dim value As Object = Nothing
                    mRows(first + r).TryGetValue(names(c), value)
                    result(c, r) = value
                Next
            Next
            MoveTo(first + taken)
            Return result
        End Function

        Public ReadOnly Property Fields As ISAFFields Implements ISAFObject.Fields
            Get
                Return mFields
            End Get
        End Property

        ''' <summary>
        ''' A value of the current row, or the linked object of a link field. Writing starts an edit of
        ''' the current row when none is pending.
        ''' </summary>
        Public Property Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
            Get
                Dim def As SAFField = mFields.Find(pIndex)
                If def IsNot Nothing AndAlso def.IsLink Then Return Linked(def)
                Dim value As Object = Nothing
                If Not Row.TryGetValue(pIndex, value) Then Throw New ArgumentException("There is no field " & pIndex & ".")
                Return value
            End Get
            Set(ByVal value As Object)
                If mFields.Items.Count > 0 AndAlso mFields.Find(pIndex) Is Nothing Then Throw New ArgumentException("There is no field " & pIndex & ".")
                If mEdit Is Nothing Then mEdit = New Dictionary(Of String, Object)(Row, StringComparer.OrdinalIgnoreCase)
                mEdit(pIndex) = value
            End Set
        End Property

        Public Property Order As String = "" Implements ISAFObject.Order
        Public Property Filter As String = "" Implements ISAFObject.Filter
        Public Property Query As String = "" Implements ISAFObject.Query
        Public ReadOnly Property BOF As Boolean Implements ISAFObject.BOF
            Get
                Return Not mIsNew AndAlso (mRows.Count = 0 OrElse mPos < 0)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean Implements ISAFObject.EOF
            Get
                Return Not mIsNew AndAlso (mRows.Count = 0 OrElse mPos >= mRows.Count)
            End Get
        End Property

        ''' <summary>
        ''' The current row's ID; setting it stands on that row, or after the last when no row has it.
        ''' </summary>
        Public Property Bookmark As Object Implements ISAFObject.Bookmark
            Get
                Return Row(Key)
            End Get
            Set(ByVal value As Object)
                MoveTo(IndexOf(value))
            End Set
        End Property

        Public Property Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
            Get
                Dim value As Object = Nothing
                mAttributes.TryGetValue(index, value)
                Return value
            End Get
            Set(ByVal value As Object)
                mAttributes(index) = value
            End Set
        End Property

        Public Property Tag As Object Implements ISAFObject.Tag
        Public Property SAFConnect As ISAFConnect Implements ISAFObject.SAFConnect
            Get
                Return mConnect
            End Get
            Set(ByVal value As ISAFConnect)
                mConnect = CType(value, SAFConnection)
            End Set
        End Property

        Public Property Parent As ISAFObject Implements ISAFObject.Parent
    End Class

End Namespace
