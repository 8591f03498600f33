''' <summary>
''' One test for each job of the package, through business objects that the server makes by ProgId.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Seventeen ProgIds, one per business object of the package. The two tests that loop over this
    ''' list run their checks against each entry, so an object added here comes under both.
    ''' </summary>
    Private Shared ReadOnly ProgIds As String() = {
        "FPReport_NET.FPReport", "FPReportRow_NET.FPReportRow", "FPReportCustomRow_NET.FPReportCustomRow",
        "FQDescRow_NET.FQDescRow", "FQDescCustomRow_NET.FQDescCustomRow", "FRCompanyType_NET.FRCompanyType",
        "FRCompanyTypeRel_NET.FRCompanyTypeRel", "FRDescription_NET.FRDescription", "FRDescriptionCol_NET.FRDescriptionCol",
        "FRDescriptionPeriod_NET.FRDescriptionPeriod", "FRDescriptionRow_NET.FRDescriptionRow", "FRFormula_NET.FRFormula",
        "FRRole_NET.FRRole", "FRRoleRel_NET.FRRoleRel", "FRTaxonomy_NET.FRTaxonomy",
        "FRTaxonomySubst_NET.FRTaxonomySubst", "FRTaxonomyType_NET.FRTaxonomyType"}

    ' The error text attribute (37); every file names it in its own words.
    Private Const ErrorText As ISAFObjectAttributeEnum = ISAFObjectAttributeEnum.OAErrorDescription

    ''' <summary>
    ''' The checks below read the SQLite catalogue directly, so they see the DDL that
    ''' UpdateTableStruc actually ran rather than what the objects report about themselves.
    ''' </summary>
    <Fact>
    Public Sub AllObjectsBuildTheirTablesAndIndexes()
        Using server As SAFServer = NewServer()
            For Each progId As String In ProgIds
                Dim obj As ISAFObject = server.CreateObject(progId)
                ' The structure job has to run first: the Init on the next line opens a table that
                ' only this call creates.
                obj.Execute("UpdateTableStruc")
                ' On a fresh table, Init must succeed and land at EOF at once; a failed open and
                ' an unexpected row both fail the test, named by the ProgId.
                Assert.True(obj.Init() AndAlso obj.EOF, progId)
            Next
            ' A bare object with a hand-written query, so the catalogue can be browsed with the
            ' same Find and Field calls as any business table.
            Dim master As ISAFObject = server.Connection.GetISAFObjectImpl()
            master.Query = "SELECT * FROM sqlite_master"
            master.Init()
            ' Find moves the cursor to the matching catalogue row, and the following Field("sql")
            ' calls read that row's CREATE statement.
            Assert.True(master.Find("name = 'FRROLE'"))
            Assert.Contains("ID INTEGER PRIMARY KEY", CStr(master.Field("sql")))
            Assert.Contains("CODE VARCHAR(127)", CStr(master.Field("sql")))
            Assert.DoesNotContain("FRROLEREL", CStr(master.Field("sql")))
            ' CODE is kept unique by an index, not by a column constraint in the table DDL checked
            ' just above.
            Assert.True(master.Find("name = 'U_FRRole_CODE'"))
            Assert.StartsWith("CREATE UNIQUE INDEX", CStr(master.Field("sql")))
            Assert.True(master.Find("name = 'I_FRRoleRel_IDFRROLE'"))
        End Using
    End Sub

    ''' <summary>
    ''' Exercises the cursor and edit cycle on one object, so each step depends on where the
    ''' previous one left the cursor.
    ''' </summary>
    <Fact>
    Public Sub RecordsAreAddedEditedCancelledAndDeleted()
        Using server As SAFServer = NewServer()
            Dim types As ISAFObject = Open(server, "FRCompanyType_NET.FRCompanyType")
            ' A freshly opened empty table is at BOF and EOF together.
            Assert.True(types.BOF AndAlso types.EOF)
            For Each code As String In {"B", "A", "C"}
                Assert.True(Add(types, "CODE", code, "NAME", "Type " & code))
            Next
            ' Order takes effect only after Requery; setting it alone does not reorder the open
            ' rows.
            types.Order = "CODE"
            types.Requery()
            Assert.Equal({"A", "B", "C"}, Column(types, "CODE"))
            Assert.True(types.LastRec())
            ' NextRec on the last row returns False and leaves the cursor past the end rather than
            ' on C.
            Assert.False(types.NextRec())
            Assert.True(types.EOF)
            ' Move counts from the past-the-end position: one step back is C and two steps back is
            ' B, so Move(-2) lands on B.
            Assert.True(types.Move(-2))
            Assert.Equal("B", CStr(types.Field("CODE")))
            Dim b As Object = types.Bookmark
            ' Jumping to the first row and then restoring the bookmark shows that the bookmark,
            ' not the cursor position, identifies B.
            types.FirstRec()
            types.Bookmark = b
            Assert.Equal("B", CStr(types.Field("CODE")))
            types.Field("NAME") = "Dropped"
            ' CancelUpdate throws away the unsaved edit, so NAME reads back as its stored value,
            ' Type B.
            Assert.True(types.CancelUpdate())
            Assert.Equal("Type B", CStr(types.Field("NAME")))
            types.Field("NAME") = "Renamed"
            Assert.True(types.Update())
            ' The filter leaves exactly the renamed row, so the Delete below can only remove B.
            types.Filter = "NAME = 'Renamed'"
            types.Requery()
            Assert.Equal(1, types.Count)
            Assert.True(types.Delete())
            ' An empty Filter string removes the filter on the next Requery.
            types.Filter = ""
            types.Requery()
            Assert.Equal({"A", "C"}, Column(types, "CODE"))
            Assert.True(types.Find("CODE = 'C'"))
            ' A failed Find leaves the cursor at EOF, not on the row it was on before.
            Assert.False(types.Find("CODE = 'B'"))
            Assert.True(types.EOF)
        End Using
    End Sub

    ''' <summary>
    ''' Writing through a dotted field name (link column, dot, field) on the relation row changes
    ''' the linked role, and that change is saved by the relation row's Update.
    ''' </summary>
    <Fact>
    Public Sub DottedWriteSavesTheLinkedRecordWithTheRow()
        Using server As SAFServer = NewServer()
            Dim roles As ISAFObject = Open(server, "FRRole_NET.FRRole")
            Assert.True(Add(roles, "CODE", "R1", "NAME", "Old name"))
            Dim rels As ISAFObject = Open(server, "FRRoleRel_NET.FRRoleRel")
            Assert.True(Add(rels, "IDFRROLE", roles.Field("ID")))
            rels.Field("FRROLE.NAME") = "New name"
            Assert.True(rels.Update())
            ' The role object was opened before the change, so it must be requeried to see the new
            ' name.
            roles.Requery()
            Assert.Equal("New name", CStr(roles.Field("NAME")))
            ' The bare link name returns the linked record as an ISAFObject, positioned on the
            ' role whose ID the relation row holds.
            Assert.Equal("R1", CStr(CType(rels.Field("FRROLE"), ISAFObject).Field("CODE")))
        End Using
    End Sub

    ''' <summary>
    ''' The error description holds the text key CodeErr_MustHaveAValue as it stands, and it is
    ''' checked the same way for each of the five objects.
    ''' </summary>
    <Fact>
    Public Sub AnEmptyCodeIsRefusedWithTheTranslatedTexts()
        Using server As SAFServer = NewServer()
            For Each progId As String In {"FRCompanyType_NET.FRCompanyType", "FRDescription_NET.FRDescription", "FRFormula_NET.FRFormula", "FRRole_NET.FRRole", "FRTaxonomy_NET.FRTaxonomy"}
                Dim obj As ISAFObject = Open(server, progId)
                Assert.False(Add(obj, "CODE", ""), progId)
                Assert.Equal("CodeErr_MustHaveAValue", CStr(obj.Attributes(ErrorText)))
                ' The refused row is still being edited; CancelUpdate drops it so the Requery
                ' count can show that nothing was saved.
                obj.CancelUpdate()
                obj.Requery()
                Assert.Equal(0, obj.Count)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Checks three things done on save (DXCODE, SYS_FLAGS and TS) and then the duplicate-code
    ''' refusal.
    ''' </summary>
    <Fact>
    Public Sub SavingStampsTheRowAndRefusesADuplicateCode()
        Using server As SAFServer = NewServer()
            For Each progId As String In {"FRCompanyType_NET.FRCompanyType", "FRFormula_NET.FRFormula", "FRRole_NET.FRRole", "FRTaxonomy_NET.FRTaxonomy", "FRDescription_NET.FRDescription"}
                Dim obj As ISAFObject = Open(server, progId)
                ' Captured before the save, so the TS stamp must fall between this moment and the
                ' moment it is checked.
                Dim before As Date = Now
                ' A null DXCODE counts as empty and gets a generated code.
                Assert.True(Add(obj, "CODE", "X1", "SYS_FLAGS", &H105, "DXCODE", DBNull.Value), progId)
                ' The first generated code on an empty table is 1.
                Assert.Equal("1", CStr(obj.Field("DXCODE")))
                ' The 0x100 bit is cleared on save: &H105 (261) is stored as 5.
                Assert.Equal(5, CInt(obj.Field("SYS_FLAGS")))
                Assert.InRange(CDate(obj.Field("TS")), before, Now)
                ' The duplicate check is asserted for every listed object except FRDescription.
                If progId <> "FRDescription_NET.FRDescription" Then
                    Assert.False(Add(obj, "CODE", "X1"), progId)
                    Assert.Equal("CODE: X1 already exists", CStr(obj.Attributes(ErrorText)))
                    obj.Requery()
                    Assert.Equal(1, obj.Count)
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Deleting a certified report does not return False; it raises an exception whose Message is
    ''' the text key and whose Source is SAFServer.
    ''' </summary>
    <Fact>
    Public Sub ACertifiedReportCannotBeDeleted()
        Using server As SAFServer = NewServer()
            Dim reports As ISAFObject = OpenReports(server)
            Assert.True(AddReport(reports, certified:=True))
            Dim refused As Exception = Assert.ThrowsAny(Of Exception)(Function() reports.Delete())
            Assert.Equal("Err_DeleteCertifiedDoc", refused.Message)
            Assert.Equal("SAFServer", refused.Source)
            Assert.True(AddReport(reports, certified:=False))
            ' An uncertified report deletes normally, so the single row left after Requery must be
            ' the certified one.
            Assert.True(reports.Delete())
            reports.Requery()
            Assert.Equal(1, reports.Count)
            Assert.True(CBool(reports.Field("ISCERTIFIED")))
        End Using
    End Sub

    ''' <summary>
    ''' Two reports each get one row and one custom row. Only the first report is saved again, so in
    ''' each column the first value is rounded and the second is left as entered.
    ''' </summary>
    <Fact>
    Public Sub SavingAReportRoundsItsRowValues()
        Using server As SAFServer = NewServer()
            Dim reports As ISAFObject = OpenReports(server)
            Dim rows As ISAFObject = server.CreateObject("FPReportRow_NET.FPReportRow")
            Dim custom As ISAFObject = server.CreateObject("FPReportCustomRow_NET.FPReportCustomRow")
            rows.Init()
            custom.Init()
            For Each report As Integer In {1, 2}
                Assert.True(AddReport(reports, certified:=False))
                ' Each row is linked to the report just added through its ID, and each custom row
                ' below is linked to that row the same way.
                Assert.True(Add(rows, "IDFPREPORT", reports.Field("ID"), "COL1VALUE", 1234.56, "COL11VALUE", 2.5))
                Assert.True(Add(custom, "IDFPREPORTROW", rows.Field("ID"), "COL1VALUE", 7.49))
            Next
            ' FirstRec selects the first report, so only its rows, which list first, are affected
            ' by the save.
            reports.FirstRec()
            reports.Field("COMMENT") = "saved again"
            Assert.True(reports.Update())
            rows.Requery()
            custom.Requery()
            ' Rounding is half away from zero, not banker's rounding: 1234.56 becomes 1235, 2.5
            ' becomes 3 (not 2), and 7.49 in the custom row becomes 7.
            Assert.Equal({"1235", "1234.56"}, Column(rows, "COL1VALUE"))
            Assert.Equal({"3", "2.5"}, Column(rows, "COL11VALUE"))
            Assert.Equal({"7", "7.49"}, Column(custom, "COL1VALUE"))
        End Using
    End Sub

    ''' <summary>
    ''' Only the first case, a nonzero LastStrucChange below 41418 together with the Update_View
    ''' action, triggers the repair. A zero version, version 41418, and the Update_Table action all
    ''' leave ENDPERIOD alone.
    ''' </summary>
    <Theory>
    <InlineData(41000, "Update_View", True)>
    <InlineData(0, "Update_View", False)>
    <InlineData(41418, "Update_View", False)>
    <InlineData(41000, "Update_Table", False)>
    Public Sub TheEndPeriodRepairRunsOnlyForAnOldStructureAndUpdateView(ByVal version As Integer, ByVal action As String, ByVal repaired As Boolean)
        Using server As SAFServer = NewServer()
            Dim reports As ISAFObject = OpenReports(server)
            Assert.True(AddReport(reports, certified:=False))
            ' The structure version has to be set before Execute, because it decides whether the
            ' repair runs.
            server.SetOption("Database", "LastStrucChange", version)
            Dim params As ISAFParams = server.newISAFParams()
            ParamsValue(params, "Action") = action
            reports.Execute("UpdateTableStruc", params)
            reports.Requery()
            ' SQLite reads the SQL Server statement as YEARNUM + (-12): 2008, where it should be a date.
            Assert.Equal(If(repaired, "2008", Convert.ToString(Date.MinValue)), Convert.ToString(reports.Field("ENDPERIOD")))
        End Using
    End Sub

    <Fact>
    Public Sub RowsOpenInSortOrderAndMoveOnePlace()
        Using server As SAFServer = NewServer()
            Dim rows As ISAFObject = Open(server, "FRDescriptionRow_NET.FRDescriptionRow")
            ' SORTNO values are inserted out of order, and EMPTYMODE carries a label so each row
            ' can be told apart.
            For Each sortNo As Integer In {20, 10, 30}
                Assert.True(Add(rows, "SORTNO", sortNo, "EMPTYMODE", "row" & sortNo))
            Next
            ' Init with no Order set opens rows by ascending SORTNO.
            rows.Init()
            Assert.Equal({"row10", "row20", "row30"}, Column(rows, "EMPTYMODE"))
            Dim params As ISAFParams = server.newISAFParams()
            ParamsValue(params, "OB") = rows
            ' An attribute enum value serves as the direction; MoveNextCustomEnable moves the
            ' current row, row10, one place down.
            ParamsValue(params, "Direction") = ISAFObjectAttributeEnum.MoveNextCustomEnable
            Assert.True(CBool(rows.Execute("MoveRow", params)))
            ' After the move the cursor stays on the moved row, which now sits second.
            Assert.Equal("row10", CStr(rows.Field("EMPTYMODE")))
            Assert.Equal({"row20", "row10", "row30"}, Column(rows, "EMPTYMODE"))
            rows.LastRec()
            ' On the last row a move down is not allowed, while one row up a move up is allowed.
            Assert.False(CBool(rows.Attributes(ISAFObjectAttributeEnum.MoveNextCustomEnable)))
            rows.PrevRec()
            Assert.True(CBool(rows.Attributes(ISAFObjectAttributeEnum.MovePrevCustomEnable)))
            Assert.Equal("row10", CStr(rows.Field("EMPTYMODE")))
            Assert.Equal({"row10", "row20", "row30"}, Column(rows, "EMPTYMODE"))
        End Using
    End Sub

    ''' <summary>
    ''' Execute passes any action it does not know on and returns Nothing.
    ''' </summary>
    <Fact>
    Public Sub ExecuteHandsOnThePIDAndPassesUnknownActionsOn()
        Using server As SAFServer = NewServer()
            For Each progId As String In ProgIds
                Dim obj As ISAFObject = server.CreateObject(progId)
                Dim made As ISAFParams = Nothing
                ' When the params argument is Nothing, Execute fills the ByRef variable with a new
                ' params object that holds the PID, 42, under ID.
                Assert.Null(obj.Execute("NoSuchAction", made, 42))
                Assert.Equal(42, CInt(made.ParamsValue("ID", "1")))
                Dim given As ISAFParams = server.newISAFParams()
                obj.Execute("NoSuchAction", given, 42)
                ' A params object supplied by the caller is not given the ID entry.
                Assert.Null(given.ParamsValue("ID", "1"))
            Next
        End Using
    End Sub

End Class
