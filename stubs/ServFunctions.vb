' Stand-in for the SAF framework's shared service functions (Mellaria.SAF.ServFunctions), which
' cannot be had here. Only the functions that the package calls, in the forms it calls them.
Namespace Mellaria.SAF.ServFunctions

    Public Module SAFServFunctions

        ''' <summary>
        ''' The value under a key path of a params tree; the path is given as separate keys or as one
        ''' array. A path that was never set reads as Nothing.
        ''' </summary>
        Public Property ParamsValue(ByVal params As ISAFParams, ByVal ParamArray keys() As String) As Object
            Get
                Return params.ParamsValue(keys)
            End Get
            Set(ByVal value As Object)
                params.ParamsValue(keys) = value
            End Set
        End Property

        ''' <summary>
        ''' A new code that starts with the prefix and that no row of obj's table holds in DXCODE yet.
        ''' </summary>
        Public Function GetDXCode(ByVal obj As ISAFObject, Optional ByVal prefix As String = "") As String
            Dim used As New HashSet(Of String)
            Dim table As ISAFObject = OpenTable(obj)
            Do While Not table.EOF
                used.Add(Convert.ToString(table.Field("DXCODE")))
                table.NextRec()
            Loop
            Dim n As Integer = used.Count
            Do
                n += 1
            Loop While used.Contains(prefix & n)
            Return prefix & n
        End Function

        ''' <summary>
        ''' "" when no other row of obj's table holds the current row's values of a unique index of the
        ''' business object (obj.Parent): a U_… entry with Unique = True and fields Field_1…Field_n.
        ''' Otherwise a message that names the index's fields and the value.
        ''' </summary>
        Public Function CheckUniqueFields(ByVal obj As ISAFObject) As String
            Dim indexes As SAFParams = TryCast(obj.Parent.Attributes(ISAFObjectAttributeEnum.ISAFObjectIndexes), SAFParams)
            If indexes Is Nothing Then Return ""
            Dim table As ISAFObject = OpenTable(obj)
            For Each name As String In indexes.Keys
                Dim index As SAFParams = indexes.Item(name)
                If Not name.StartsWith("U_", StringComparison.OrdinalIgnoreCase) OrElse Not CBool(index.ParamsValue("Unique")) Then Continue For
                Dim fields As List(Of String) = SAFData.IndexFields(index)
                If fields.Any(Function(f) SAFData.IsEmpty(obj.Field(f))) Then Continue For
                Dim values As List(Of String) = fields.Select(Function(f) Convert.ToString(obj.Field(f))).ToList()
                table.FirstRec()
                Do While Not table.EOF
                    If Convert.ToString(table.Field("ID")) <> Convert.ToString(obj.Field("ID")) AndAlso
                       fields.Select(Function(f) Convert.ToString(table.Field(f))).SequenceEqual(values) Then
                        Return String.Join(", ", fields) & ": " & String.Join(", ", values) & " already exists"
                    End If
                    table.NextRec()
                Loop
            Next
            Return ""
        End Function

        ''' <summary>
        ''' Moves the current row of params "OB" one place down (Direction MoveNextCustomEnable) or up
        ''' (MovePrevCustomEnable): it swaps the row's SORTNO with its neighbour's, saves both, reorders
        ''' and stays on the row that moved. False at either end, where nothing changes.
        ''' </summary>
        Public Function MoveRecord(ByVal params As ISAFParams) As Boolean
            Dim ob As ISAFObject = CType(params.ParamsValue("OB"), ISAFObject)
            If ob.BOF OrElse ob.EOF Then Return False
            Dim row As Object = ob.Bookmark
            Dim sortNo As Object = ob.Field("SORTNO")
            Select Case CType(params.ParamsValue("Direction"), ISAFObjectAttributeEnum)
                Case ISAFObjectAttributeEnum.MoveNextCustomEnable
                    ob.NextRec()
                Case ISAFObjectAttributeEnum.MovePrevCustomEnable
                    ob.PrevRec()
                Case Else
                    Return False
            End Select
            If ob.BOF OrElse ob.EOF Then
                ob.Bookmark = row
                Return False
            End If
            Dim otherSortNo As Object = ob.Field("SORTNO")
            ob.Field("SORTNO") = sortNo
            If Not ob.Update() Then Return False
            ob.Bookmark = row
            ob.Field("SORTNO") = otherSortNo
            If Not ob.Update() Then Return False
            ob.Requery()
            ob.Bookmark = row
            Return True
        End Function

        ''' <summary>
        ''' A second data object on the whole table of obj, opened on its first row.
        ''' </summary>
        Private Function OpenTable(ByVal obj As ISAFObject) As ISAFObject
            Dim table As ISAFObject = obj.SAFConnect.GetISAFObjectImpl()
            table.Query = obj.Query
            table.Init()
            Return table
        End Function

    End Module

End Namespace
