''' <summary>
''' Checks the status codes and messages of the purpose, account and branch/product/account
''' validations that pairs of BL classes share, against rows seeded in the PostgreSQL database. Each
''' theory creates the BL type named in its InlineData by reflection and calls it late-bound through
''' Object, so the same assertions run on both types. Element 0 of each returned array holds the
''' status, and element 1 holds the message XML, whose codes and caption-based texts are asserted.
''' The shared constructor seeds once per class and skips rows that already exist, so reruns on the
''' same database do not fail.
''' </summary>
Public Class AccountCheckTests
    ''' <summary>
    ''' Captions are looked up by table and field, and the field captions here (Purpose, Branch,
    ''' Account) are the words the asserted message texts begin with.
    ''' </summary>
    Private Const Captions As String = "<ScrCaption><SAM_tAcctPayOutTypeent><Purpose>Purpose</Purpose></SAM_tAcctPayOutTypeent><DEP_tDupCertDetl><BrID>Branch</BrID><PrdID>Product</PrdID><AcctID>Account</AcctID></DEP_tDupCertDetl></ScrCaption>"

    Shared Sub New()
        ' The NOPE_B values used below are never seeded, so they act as unknown ids.
        Exec("INSERT INTO SAM_tBrMst (BrId, BrName) VALUES ('B01', 'Head office') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tPrdMst (PrdId, PrdName) VALUES ('BPRD1', 'Deposit') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO DEP_tAcctMst (BrID, PrdID, AcctID) VALUES ('B01', 'BPRD1', 'BACC1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tAcctPayOutTypeEnt (PayOutTypeID, Purpose) VALUES ('BPAY1', 'BPUR1') ON CONFLICT DO NOTHING")
    End Sub

    <Theory>
    <InlineData(GetType(WELNONO.BL_AutoPostDetails))>
    <InlineData(GetType(WELNONO.BL_GLAutoPostDetails))>
    Public Sub KnownPurposePassesTheCheckAndFailsTheNewEntryWithV023AndUnknownTheReverseWithV031(ByVal blType As Type)
        Dim bl As Object = Activator.CreateInstance(blType)
        ' Set before any check, because the message texts are built from these captions.
        bl.ScrXmlCaption = Captions
        ' The two purpose checks mirror each other: a known purpose passes FnChkPurpose with "-1"
        ' and fails FnChkPurposeExist with "0" and V023, while an unknown one does the reverse,
        ' failing with V031.
        Assert.Equal("-1", bl.FnChkPurpose("uid", "BPUR1", "", "en-US")(0))
        Assert.Equal("-1", bl.FnChkPurposeExist("uid", "NOPE_B", "", "en-US")(0))
        Dim ret As String() = bl.FnChkPurpose("uid", "NOPE_B", "", "en-US")
        Assert.Equal("0", ret(0))
        Assert.Equal({"V031"}, Codes(ret(1)))
        Assert.Contains("Purpose is not valid.", ret(1))
        ret = bl.FnChkPurposeExist("uid", "BPUR1", "", "en-US")
        Assert.Equal("0", ret(0))
        Assert.Equal({"V023"}, Codes(ret(1)))
        Assert.Contains("Purpose already exists.", ret(1))
    End Sub

    <Theory>
    <InlineData(GetType(WELNONO.BL_FMarking))>
    <InlineData(GetType(WELNONO.BL_ReceiptNoModification))>
    Public Sub FoundAccountAnswersMinusOneWithV023AndUnknownZeroWithV031(ByVal blType As Type)
        Dim bl As Object = Activator.CreateInstance(blType)
        bl.ScrXmlCaption = Captions
        Dim ret As String() = bl.FnChkARCAcctID("uid", "B01", "BPRD1", "BACC1", "", "en-US", "M")
        ' Here "-1" marks a found account yet still carries a V023 message, so a caller must read
        ' element 0 rather than the mere presence of a message.
        Assert.Equal("-1", ret(0))
        Assert.Equal({"V023"}, Codes(ret(1)))
        Assert.Contains("Account already exists.", ret(1))
        ' Mode "N" on the same found account yields a different text from mode "M".
        Assert.Contains("Details Already Exist!", bl.FnChkARCAcctID("uid", "B01", "BPRD1", "BACC1", "", "en-US", "N")(1))
        ret = bl.FnChkARCAcctID("uid", "B01", "NOPE_B", "BACC1", "", "en-US", "M")
        Assert.Equal("0", ret(0))
        Assert.Equal({"V031"}, Codes(ret(1)))
        Assert.Contains("Account is not valid.", ret(1))
    End Sub

    <Theory>
    <InlineData(GetType(WELNONO.BL_FMarking))>
    <InlineData(GetType(WELNONO.BL_ReceiptNoModification))>
    Public Sub BranchProductOrAccountByIdCode(ByVal blType As Type)
        Dim bl As Object = Activator.CreateInstance(blType)
        bl.ScrXmlCaption = Captions
        ' The last argument picks what the third value is checked as: 1 with "B01" finds the
        ' branch, 3 with "BACC1" the account, and 33 with an unknown id gives "0" and V031 as an
        ' account.
        Dim ret As String() = bl.FnChk_BrdPrdAcct("uid", "B01", "BPRD1", "B01", "", "en-US", 1)
        Assert.Equal("-1", ret(0))
        Assert.Contains("Branch already exists.", ret(1))
        Assert.Equal("-1", bl.FnChk_BrdPrdAcct("uid", "B01", "BPRD1", "BPRD1", "", "en-US", 22)(0))
        Assert.Equal("-1", bl.FnChk_BrdPrdAcct("uid", "B01", "BPRD1", "BACC1", "", "en-US", 3)(0))
        ret = bl.FnChk_BrdPrdAcct("uid", "B01", "BPRD1", "NOPE_B", "", "en-US", 33)
        Assert.Equal("0", ret(0))
        Assert.Equal({"V031"}, Codes(ret(1)))
        Assert.Contains("Account is not valid.", ret(1))
    End Sub
End Class
