Imports WELNONO.SAM.BL

Public Class GeneralTests
    Private Const Captions As String = "<ScrCaption><SAM_tGeneral><Code>Code</Code></SAM_tGeneral><BRS_tBillsReceivDet><InstrAmt>Amount</InstrAmt><AcctID>Account</AcctID><AMT>Credit</AMT></BRS_tBillsReceivDet></ScrCaption>"

    Shared Sub New()
        Exec("INSERT INTO SAM_tGeneral (Code, Descr) VALUES ('BGEN1', 'General') ON CONFLICT DO NOTHING")
        ' Account BACC1 exists only for branch B01 and product BPRD1; the bill rows are checked
        ' against this combination.
        Exec("INSERT INTO DEP_tAcctMst (BrID, PrdID, AcctID) VALUES ('B01', 'BPRD1', 'BACC1') ON CONFLICT DO NOTHING")
    End Sub

    Private Shared Function Code(ByVal strCode As String) As String()
        Return New BL_SAM_General With {.ScrXmlCaption = Captions}.FnKeyFiledValdtion("uid", Request("N", <SAM_tGeneral><Code><%= strCode %></Code></SAM_tGeneral>))
    End Function

    Private Shared Function Bill(ByVal strInstrAmt As String, ByVal strTotal As String, ByVal ParamArray rows() As XElement) As String()
        ' Bill sends the entered amount in the header, the expected total in GrdActDet_TotXml, and
        ' the rows as escaped text in GrdActDet_GrdXml.
        Return New BL_SAM_General With {.ScrXmlCaption = Captions}.FnRecordValdtion("uid", Request("N",
            <BRS_tBillsReceivDet><InstrAmt><%= strInstrAmt %></InstrAmt></BRS_tBillsReceivDet>,
            <TBLCONTROL><GrdActDet_TotXml><%= strTotal %></GrdActDet_TotXml><GrdActDet_GrdXml><%= <NewDataSet><%= rows %></NewDataSet>.ToString() %></GrdActDet_GrdXml></TBLCONTROL>))
    End Function

    <Fact>
    Public Sub NewCodePassesAndExistingCodeFailsWithV023()
        Dim ret As String() = Code("NOPE_B")
        Assert.Equal("-1", ret(0))
        Assert.Empty(Codes(ret(1)))
        ret = Code("BGEN1")
        Assert.Equal("0", ret(0))
        Assert.Equal({"V023"}, Codes(ret(1)))
        Assert.Contains("Code already exists.", ret(1))
    End Sub

    <Fact>
    Public Sub BillMatchingItsTotalWithGoodRowsPasses()
        ' "1500" and "1500.00" count as equal, so the amount is compared against the total as a
        ' number and not as text.
        Dim ret As String() = Bill("1500", "<Table><AMT>1500.00</AMT></Table>", <Det><BrID>B01</BrID><PrdID>BPRD1</PrdID><AcctID>BACC1</AcctID><AMT>1500</AMT></Det>)
        Assert.Equal("-1", ret(0))
        Assert.Empty(Codes(ret(1)))
    End Sub

    <Fact>
    Public Sub BillOffItsTotalFailsWithV024AndEachBadRowWithItsCodeAndValue()
        ' Every failure is reported, not just the first: V024 for 1400 against the 1500 total,
        ' then B001 for the unknown account and B002 for the zero credit, each message followed by
        ' the offending value.
        Dim ret As String() = Bill("1400", "<Table><AMT>1500</AMT></Table>",
            <Det><BrID>B01</BrID><PrdID>BPRD1</PrdID><AcctID>BACC1</AcctID><AMT>1500</AMT></Det>,
            <Det><BrID>B01</BrID><PrdID>BPRD1</PrdID><AcctID>NOPE_B</AcctID><AMT>0</AMT></Det>)
        Assert.Equal("0", ret(0))
        Assert.Equal({"V024", "B001", "B002"}, Codes(ret(1)))
        Assert.Contains("Amount does not match the total of the details.", ret(1))
        Assert.Contains("Account is not an account of the branch and product: NOPE_B", ret(1))
        Assert.Contains("Credit must be a number above zero: 0", ret(1))
    End Sub
End Class
