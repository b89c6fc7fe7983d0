Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTDeveloper

Public Class FrameworkTests
    Private Const Captions As String = "<ScrCaption><SAM_tBrMst><BrId>Branch Id</BrId></SAM_tBrMst></ScrCaption>"

    <Fact>
    Public Sub ParseReadsEnvironmentAndTablesAndRebuildKeepsThem()
        Dim xml As New clsXMLMessage
        Dim env() As Collection
        Dim ds As New DataSet
        ' strErr starts as a non-empty value, so the assertion below shows that parsing resets it
        ' to "".
        Dim strErr As String = "stale"
        Dim grid As String = "<NewDataSet><ITEMDET><A>1</A></ITEMDET></NewDataSet>"
        xml.FuncGetXMLString(Request("M", <SAM_tBrMst><BrId>B1</BrId></SAM_tBrMst>, <TBLCONTROL><X_GrdXml><%= grid %></X_GrdXml></TBLCONTROL>), env, ds, strErr, "")
        Assert.Equal("", strErr)
        ' The environment lookup ignores case, so EVOPRTNTAG finds the request mode M; a Nothing
        ' environment gives "".
        Assert.Equal("M", New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN().FnRtnEntColValue(env, "EVOPRTNTAG"))
        Assert.Equal("", New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN().FnRtnEntColValue(Nothing, "evOprtnTag"))
        ' Only the body elements become tables, in document order; the environment is returned
        ' separately and not as a table.
        Assert.Equal({"SAM_tBrMst", "TBLCONTROL"}, ds.Tables.Cast(Of DataTable).Select(Function(t) t.TableName).ToArray())
        ' The grid column keeps the embedded NewDataSet as its raw string.
        Assert.Equal(grid, ds.Tables("TBLCONTROL").Rows(0)("X_GrdXml"))

        ' The appended message text contains "<", so the round trip also checks that message text
        ' is escaped.
        Dim rebuilt As String = xml.FuncSetXMLString(env, ds, xml.FuncAppendMessage("", "V025", "VALIDATION", "a < b"))
        Dim env2() As Collection
        Dim ds2 As DataSet = Nothing
        Dim strErr2 As String = ""
        xml.FuncGetXMLString(rebuilt, env2, ds2, strErr2, "")
        Assert.Equal("B1", ds2.Tables("SAM_tBrMst").Rows(0)("BrId"))
        Assert.Equal(grid, ds2.Tables("TBLCONTROL").Rows(0)("X_GrdXml"))
        Assert.Equal({"V025"}, Codes(strErr2))
        ' The reparsed error string holds the message text escaped as &lt;.
        Assert.Contains("a &lt; b", strErr2)
    End Sub

    <Fact>
    Public Sub SchemaTypesTheColumns()
        Dim schema As String = "<xs:schema xmlns:xs='http://www.w3.org/2001/XMLSchema' xmlns:msdata='urn:schemas-microsoft-com:xml-msdata'><xs:element name='Request' msdata:IsDataSet='true'><xs:complexType><xs:choice maxOccurs='unbounded'><xs:element name='T'><xs:complexType><xs:sequence><xs:element name='N' type='xs:int' minOccurs='0'/></xs:sequence></xs:complexType></xs:element></xs:choice></xs:complexType></xs:element></xs:schema>"
        Dim env() As Collection
        Dim ds As New DataSet
        Dim strErr As String = ""
        Dim xml As New clsXMLMessage
        xml.FuncGetXMLString(Request("N", <T><N>42</N></T>), env, ds, strErr, schema)
        ' The schema types N as xs:int, so the cell reads back as the integer 42 and not as the
        ' string "42".
        Assert.Equal(42, ds.Tables("T").Rows(0)("N"))
        ' A value that does not fit the schema type raises ArgumentException instead of filling
        ' strErr.
        Assert.Throws(Of ArgumentException)(Sub() xml.FuncGetXMLString(Request("N", <T><N>x</N></T>), env, ds, strErr, schema))
    End Sub

    <Fact>
    Public Sub CaptionAndMessageText()
        ' Caption lookup ignores case in both the table and the column name, drops anything after
        ' "|" in the table name, and gives "" for an unknown column.
        Assert.Equal("Branch Id", clsXMLMessage.FnReadCaption(Captions, "sam_tbrmst", "BRID"))
        Assert.Equal("Branch Id", clsXMLMessage.FnReadCaption(Captions, "SAM_tBrMst|file.rpt", "BrId"))
        Assert.Equal("", clsXMLMessage.FnReadCaption(Captions, "SAM_tBrMst", "Other"))
        Assert.Equal("Branch Id does not exist.", New clsXMLMessage().FnGetMsg("V025", "en-US", "BrId", "SAM_tBrMst", Captions))
        ' An empty culture reads the same resource text as en-US.
        Assert.Equal(New StrManip().FNReadResource("V025", "en-US", "MSG"), New StrManip().FNReadResource("V025", "", "MSG"))
    End Sub

    <Fact>
    Public Sub GridFormatsRoundTrip()
        Dim tdll As New StrManip
        ' The grid arrives in attribute form; FnXMLInEltFrmt turns the attributes into child
        ' elements and FnXMLInAttrFrmt turns them back.
        Dim ds As DataSet = tdll.FnXMLToDS("<NewDataSet><ITEMDET A='1' B='2'/></NewDataSet>")
        Dim elt As String = tdll.FnXMLInEltFrmt(ds)
        Assert.Contains("<A>1</A>", elt)
        Assert.Equal("2", tdll.FnXMLToDS(elt).Tables("ITEMDET").Rows(0)("B"))
        Assert.Contains("A=""1""", tdll.FnXMLInAttrFrmt(tdll.FnXMLToDS(elt)))
        Assert.NotEqual("secret", tdll.Encrypt("secret"))
        ' Encrypt changes its input but always gives the same output for the same input, so
        ' encrypted values can be compared directly.
        Assert.Equal(tdll.Encrypt("secret"), tdll.Encrypt("secret"))
    End Sub
End Class
