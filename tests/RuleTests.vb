''' <summary>
''' The rules and branches that the jobs rest on, across the objects that carry them.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' The error text is the field name followed by Err_MustHaveAValue, for example
    ''' IDFPREPORTErr_MustHaveAValue.
    ''' </summary>
    <Fact>
    Public Sub EachObjectPassesOnTheDataObjectsRefusalOfAnEmptyRequiredField()
        Using server As SAFServer = NewServer()
            OpenReports(server)
            ' Ten pairs of ProgId and a required field of that object; each one is saved with a
            ' null value in that field.
            For Each required As String() In {
                    ({"FPReport_NET.FPReport", "ENDPERIOD"}), ({"FPReportRow_NET.FPReportRow", "IDFPREPORT"}),
                    ({"FQDescRow_NET.FQDescRow", "IDFRDESCRIPTION"}), ({"FRCompanyType_NET.FRCompanyType", "NAME"}),
                    ({"FRCompanyTypeRel_NET.FRCompanyTypeRel", "IDFRROLE"}), ({"FRFormula_NET.FRFormula", "NAME"}),
                    ({"FRRole_NET.FRRole", "SAFINDEX"}), ({"FRRoleRel_NET.FRRoleRel", "IDFRROLE"}),
                    ({"FRTaxonomy_NET.FRTaxonomy", "NAME"}), ({"FRTaxonomyType_NET.FRTaxonomyType", "NAME"})}
                Dim obj As ISAFObject = Open(server, required(0))
                Assert.False(Add(obj, required(1), DBNull.Value), required(0))
                Assert.Equal(required(1) & "Err_MustHaveAValue", CStr(obj.Attributes(ISAFObjectAttributeEnum.OAErrorDescription)))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub UpdateRegisterXMLCopiesCodeIntoAKeptDXCodeAndADuplicateDXCodeIsRefused()
        Using server As SAFServer = NewServer()
            Dim roles As ISAFObject = Open(server, "FRRole_NET.FRRole")
            ' The first role gets the generated DXCODE 1, which makes the explicit 1 on the next
            ' line a duplicate.
            Assert.True(Add(roles, "CODE", "A"))
            Assert.False(Add(roles, "CODE", "B", "DXCODE", "1"))
            ' This refusal is read from the last-error-code attribute, not from the error
            ' description.
            Assert.Equal("DXCODE: 1 already exists", CStr(roles.Attributes(ISAFObjectAttributeEnum.SAFObjectAttributeEnumLastErrCode)))
            ' With this option on, a new row still gets a generated DXCODE, here 2, but saving an
            ' existing row copies its CODE into DXCODE.
            server.SetOption("GDocument", "UpdateRegisterXML", 1)
            Assert.True(Add(roles, "CODE", "B"))
            Assert.Equal("2", CStr(roles.Field("DXCODE")))
            roles.FirstRec()
            roles.Field("NAME") = "Renamed"
            Assert.True(roles.Update())
            ' Row A had DXCODE 1; after its save the value is A.
            Assert.Equal("A", CStr(roles.Field("DXCODE")))
        End Using
    End Sub

    <Fact>
    Public Sub TheOtherOrderedObjectsOpenBySortNoAndMoveTheirRows()
        Using server As SAFServer = NewServer()
            For Each progId As String In {"FRDescription_NET.FRDescription", "FRDescriptionCol_NET.FRDescriptionCol", "FRDescriptionPeriod_NET.FRDescriptionPeriod", "FRTaxonomyType_NET.FRTaxonomyType"}
                Dim obj As ISAFObject = Open(server, progId)
                ' Only FRDescription is given a CODE with each row, and it is also the only object
                ' left out of the MoveRow check.
                Dim coded As Boolean = progId = "FRDescription_NET.FRDescription"
                For Each sortNo As Integer In {20, 10}
                    Assert.True(If(coded, Add(obj, "SORTNO", sortNo, "CODE", "C" & sortNo), Add(obj, "SORTNO", sortNo)), progId)
                Next
                obj.Init()
                ' IDs are taken in ascending SORTNO order, so the move below must give them back
                ' in reverse.
                Dim ids As String() = Column(obj, "ID")
                Assert.Equal({"10", "20"}, Column(obj, "SORTNO"))
                obj.Order = "SORTNO DESC"
                obj.Init()
                Assert.Equal({"20", "10"}, Column(obj, "SORTNO"))
                ' An empty Order brings back the default ascending SORTNO order on the next Init.
                obj.Order = ""
                obj.Init()
                If Not coded Then
                    Dim params As ISAFParams = server.newISAFParams()
                    ParamsValue(params, "OB") = obj
                    ParamsValue(params, "Direction") = ISAFObjectAttributeEnum.MoveNextCustomEnable
                    ' Moving the first of two rows down swaps them, so the ID column comes out
                    ' reversed.
                    Assert.True(CBool(obj.Execute("MoveRow", params)), progId)
                    Assert.Equal(ids.Reverse(), Column(obj, "ID"))
                End If
            Next
            ' A fresh object is created, so the checks below do not depend on any cursor state
            ' left by the loop.
            Dim periods As ISAFObject = server.CreateObject("FRDescriptionPeriod_NET.FRDescriptionPeriod")
            periods.Init()
            Dim moved As Object = periods.Bookmark
            Assert.False(CBool(periods.Attributes(ISAFObjectAttributeEnum.sofaMovingRow)))
            Assert.True(CBool(periods.Attributes(ISAFObjectAttributeEnum.sofaMovingRowObject)))
            ' Reading the two moving-row attributes does not move the cursor, so the bookmark is
            ' unchanged.
            Assert.Equal(Convert.ToString(moved), Convert.ToString(periods.Bookmark))
            Assert.True(periods.LastRec())
            ' The bookmark's text matches the ID of the last row.
            Assert.Equal(Convert.ToString(moved), Convert.ToString(periods.Field("ID")))
        End Using
    End Sub

End Class
