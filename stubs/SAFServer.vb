' Stand-in for the SAF server, the host program that loads the package. It cannot be had here, so
' this plain replacement only lets the package run: it makes business objects by ProgId, connects
' them, and keeps their records in SQLite (Microsoft.Data.Sqlite), in a file or in memory.
Namespace Mellaria.SAF.Host

    Public Class SAFServer
        Implements ISAFServer, IDisposable

        Private ReadOnly mClasses As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly mOptions As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        ''' <param name="database">A database file, or ":memory:".</param>
        Public Sub New(ByVal database As String)
            Dim db As New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = database}.ToString())
            db.Open()
            Connection = New SAFConnection(Me, db)
        End Sub

        Public ReadOnly Property Connection As SAFConnection

        ''' <summary>
        ''' Makes the business objects of a package known by the ProgId that each class carries.
        ''' </summary>
        Public Sub Register(ByVal package As Assembly)
            For Each t As Type In package.GetTypes()
                Dim progId As ProgIdAttribute = t.GetCustomAttribute(Of ProgIdAttribute)()
                If progId IsNot Nothing AndAlso GetType(ISAFObject).IsAssignableFrom(t) Then mClasses(progId.Value) = t
            Next
        End Sub

        ''' <summary>
        ''' A new, connected business object for a ProgId ("FRRole_NET.FRRole") or for the class part of
        ''' one, as a link field names it ("FRROLE"); Nothing when no registered class carries the name.
        ''' </summary>
        Public Function CreateObject(ByVal name As String) As ISAFObject
            For Each entry As KeyValuePair(Of String, Type) In mClasses
                If String.Equals(entry.Key, name, StringComparison.OrdinalIgnoreCase) OrElse
                   entry.Key.EndsWith("." & name, StringComparison.OrdinalIgnoreCase) Then
                    Dim obj As ISAFObject = CType(Activator.CreateInstance(entry.Value), ISAFObject)
                    obj.SAFConnect = Connection
                    Return obj
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Sets an option that GetOption and GetUserOption then give, such as Database/LastStrucChange.
        ''' </summary>
        Public Sub SetOption(ByVal section As String, ByVal key As String, ByVal value As Object)
            mOptions(section & "/" & key) = value
        End Sub

        Friend Function GetOption(ByVal section As String, ByVal key As String, ByVal defaultValue As Object) As Object
            Dim value As Object = Nothing
            Return If(mOptions.TryGetValue(section & "/" & key, value), value, defaultValue)
        End Function

        Public Function newISAFParams() As ISAFParams Implements ISAFServer.newISAFParams
            Return New SAFParams()
        End Function

        ''' <summary>
        ''' The stand-in has no translation tables, so every key stands for itself.
        ''' </summary>
        Public Function Translate(ByVal key As String, Optional ByVal sourceLanguage As SAFLanguageEnum = SAFLanguageEnum.SAFLanguageEnumDefault, Optional ByVal targetLanguage As SAFLanguageEnum = SAFLanguageEnum.sysSAFCurrentLanguage) As String Implements ISAFServer.Translate
            Return key
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Connection.Db.Dispose()
        End Sub

    End Class

    Public Class SAFConnection
        Implements ISAFConnect

        Private ReadOnly mServer As SAFServer
        Friend ReadOnly Db As SqliteConnection

        Friend Sub New(ByVal server As SAFServer, ByVal db As SqliteConnection)
            mServer = server
            Me.Db = db
        End Sub

        Friend ReadOnly Property Server As SAFServer
            Get
                Return mServer
            End Get
        End Property

        Public ReadOnly Property Parent As ISAFServer Implements ISAFConnect.Parent
            Get
                Return mServer
            End Get
        End Property

        Public Function GetISAFObjectImpl() As ISAFObject Implements ISAFConnect.GetISAFObjectImpl
            Return New SAFData(Me)
        End Function

        ''' <summary>
        ''' Runs the SQL as it is given and returns the number of rows it changed.
        ''' </summary>
        Public Function ExecuteSQL(ByVal sql As String, Optional ByVal mode As SQLExecuteEnum = SQLExecuteEnum.NoReturn) As Object Implements ISAFConnect.ExecuteSQL
            Return Command(sql).ExecuteNonQuery()
        End Function

        Public Function GetOption(ByVal level As Integer, ByVal section As String, ByVal key As String, Optional ByVal defaultValue As Object = Nothing, Optional ByVal saveDefault As Boolean = False) As Object Implements ISAFConnect.GetOption
            Return mServer.GetOption(section, key, defaultValue)
        End Function

        Public Function GetUserOption(ByVal level As Integer, ByVal section As String, ByVal key As String, Optional ByVal defaultValue As Object = Nothing, Optional ByVal saveDefault As Boolean = False) As Object Implements ISAFConnect.GetUserOption
            Return mServer.GetOption(section, key, defaultValue)
        End Function

        ''' <summary>
        ''' A command whose @p0, @p1 … take the values in order.
        ''' </summary>
        Friend Function Command(ByVal sql As String, ByVal ParamArray values() As Object) As SqliteCommand
            Dim cmd As SqliteCommand = Db.CreateCommand()
            cmd.CommandText = sql
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Friend Function Rows(ByVal sql As String, ByVal ParamArray values() As Object) As List(Of Dictionary(Of String, Object))
            Dim result As New List(Of Dictionary(Of String, Object))
            Using reader As SqliteDataReader = Command(sql, values).ExecuteReader()
                Do While reader.Read()
                    Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    For i As Integer = 0 To reader.FieldCount - 1
                        row(reader.GetName(i)) = reader.GetValue(i)
                    Next
                    result.Add(row)
                Loop
            End Using
            Return result
        End Function

    End Class

    ''' <summary>
    ''' A params tree: each node holds a value and children by key, without regard to case.
    ''' </summary>
    Public Class SAFParams
        Implements ISAFParams

        Private ReadOnly mChildren As New Dictionary(Of String, SAFParams)(StringComparer.OrdinalIgnoreCase)
        Private mValue As Object

        Public ReadOnly Property Keys As IEnumerable(Of String)
            Get
                Return mChildren.Keys
            End Get
        End Property

        Public Function Item(ByVal key As String) As SAFParams
            Return Node({key}, False)
        End Function

        Public Property ParamsValue(ByVal ParamArray keys() As String) As Object Implements ISAFParams.ParamsValue
            Get
                Dim found As SAFParams = Node(keys, False)
                Return If(found Is Nothing, Nothing, found.mValue)
            End Get
            Set(ByVal value As Object)
                Node(keys, True).mValue = value
            End Set
        End Property

        Private Function Node(ByVal keys() As String, ByVal create As Boolean) As SAFParams
            Dim current As SAFParams = Me
            For Each key As String In keys
                Dim child As SAFParams = Nothing
                If Not current.mChildren.TryGetValue(key, child) Then
                    If Not create Then Return Nothing
                    child = New SAFParams()
                    current.mChildren.Add(key, child)
                End If
                current = child
            Next
            Return current
        End Function

    End Class

    Public Class SAFFields
        Implements ISAFFields

        Public ReadOnly Items As New List(Of SAFField)

        Public Sub Clear() Implements ISAFFields.Clear
            Items.Clear()
        End Sub

        Public Function newField() As ISAFField Implements ISAFFields.newField
            Return New SAFField()
        End Function

        Public Sub Add(ByVal field As ISAFField) Implements ISAFFields.Add
            Items.Add(CType(field, SAFField))
        End Sub

        Public Function Find(ByVal name As String) As SAFField
            Return Items.FirstOrDefault(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

    End Class

    Public Class SAFField
        Implements ISAFField

        ' The files' required and mandatory names.
        Private Shared ReadOnly RequiredNames As ISAFFieldAttributeEnum() = {
            ISAFFieldAttributeEnum.FARequired, ISAFFieldAttributeEnum.attrMandatory, ISAFFieldAttributeEnum.saAttMandatory,
            ISAFFieldAttributeEnum.SAF_ATTR_FLD_REQUIREDFIELD, ISAFFieldAttributeEnum.FIELD_MANDATORY,
            ISAFFieldAttributeEnum.SAFAttr_Mandatory, ISAFFieldAttributeEnum.SAFFieldAttributeEnumRequired,
            ISAFFieldAttributeEnum.SAFFieldRequired, ISAFFieldAttributeEnum.sysSAFMandatory, ISAFFieldAttributeEnum.sdFieldIsRequired}

        Private ReadOnly mAttributes As New HashSet(Of ISAFFieldAttributeEnum)

        Public Property Name As String Implements ISAFField.Name
        Public Property FType As SAFDataType Implements ISAFField.FType
        Public Property Size As Integer Implements ISAFField.Size
        Public Property IndexType As IndexTypeEnum Implements ISAFField.IndexType
        Public Property LinkObject As String Implements ISAFField.LinkObject
        Public Property LinkAttributes As LinkAttributeEnum Implements ISAFField.LinkAttributes
        Public Property LinkQuery As String Implements ISAFField.LinkQuery
        Public ReadOnly Property LinkProperty As ISAFProperty = New SAFProperty() Implements ISAFField.LinkProperty

        Public Property Attributes(ByVal attribute As ISAFFieldAttributeEnum) As Boolean Implements ISAFField.Attributes
            Get
                Return mAttributes.Contains(attribute)
            End Get
            Set(ByVal value As Boolean)
                If value Then mAttributes.Add(attribute) Else mAttributes.Remove(attribute)
            End Set
        End Property

        ''' <summary>
        ''' A link field names another object and is not stored.
        ''' </summary>
        Public ReadOnly Property IsLink As Boolean
            Get
                Return Not String.IsNullOrEmpty(LinkObject)
            End Get
        End Property

        Public ReadOnly Property Required As Boolean
            Get
                Return RequiredNames.Any(AddressOf mAttributes.Contains)
            End Get
        End Property

    End Class

    Public Class SAFProperty
        Implements ISAFProperty

        Public Property Name As String Implements ISAFProperty.Name
        Public Property Value As Object Implements ISAFProperty.Value
    End Class

End Namespace
