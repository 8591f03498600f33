''' <summary>
''' The host's part in the tests: a server on an in-memory database with the package registered.
''' </summary>
Friend Module Host

    Friend Function NewServer() As SAFServer
        Dim server As New SAFServer(":memory:")
        server.Register(GetType(FRRole).Assembly)
        Return server
    End Function

    ''' <summary>
    ''' Makes the object by ProgId, builds its table and opens it.
    ''' </summary>
    Friend Function Open(ByVal server As SAFServer, ByVal progId As String) As ISAFObject
        Dim obj As ISAFObject = server.CreateObject(progId)
        obj.Execute("UpdateTableStruc")
        obj.Init()
        Return obj
    End Function

    ''' <summary>
    ''' Adds a row with the given field/value pairs and returns what Update answers.
    ''' </summary>
    Friend Function Add(ByVal obj As ISAFObject, ByVal ParamArray pairs() As Object) As Boolean
        obj.AddNew()
        For i As Integer = 0 To pairs.Length - 1 Step 2
            obj.Field(CStr(pairs(i))) = pairs(i + 1)
        Next
        Return obj.Update()
    End Function

    ''' <summary>
    ''' The values of one field over the whole set, in its order.
    ''' </summary>
    Friend Function Column(ByVal obj As ISAFObject, ByVal field As String) As String()
        obj.FirstRec()
        Dim rows As Object(,) = CType(obj.GetRows(fields:=field), Object(,))
        obj.FirstRec()
        Return Enumerable.Range(0, rows.GetLength(1)).Select(Function(r) Convert.ToString(rows(0, r))).ToArray()
    End Function

    ''' <summary>
    ''' FPReport saves run AfterUpdate, which needs the row tables.
    ''' </summary>
    Friend Function OpenReports(ByVal server As SAFServer) As ISAFObject
        Open(server, "FPReportRow_NET.FPReportRow")
        Open(server, "FPReportCustomRow_NET.FPReportCustomRow")
        Return Open(server, "FPReport_NET.FPReport")
    End Function

    Friend Function AddReport(ByVal reports As ISAFObject, ByVal certified As Boolean) As Boolean
        Return Add(reports, "YEARNUM", 2020, "REPORTYEAR", 2020, "ISCERTIFIED", certified, "ENDPERIOD", Date.MinValue)
    End Function

End Module
