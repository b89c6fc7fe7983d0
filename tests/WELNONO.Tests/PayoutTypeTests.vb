''' <summary>
''' Exercises the payout type business layer against seeded database rows. FnChkPayIDExt accepts a
''' stored payout type and rejects an unknown one with V031. FnValidate checks a debit product and
''' operation and a credit product and operation together, and reports each broken field with its
''' own P006 message. The shared constructor seeds once before the first test, and each reply is
''' read as ret(0) "-1" for pass and "0" for fail.
''' </summary>
Public Class PayoutTypeTests
    Private Const Captions As String = "<ScrCaption><SAM_tAcctPayOutTypeent><PayOutTypeID>Payout Type</PayOutTypeID></SAM_tAcctPayOutTypeent></ScrCaption>"
    Private ReadOnly bl As New WELNONO.clsBL_PayoutTypeEnt With {.ScrXmlCaption = Captions}

    Shared Sub New()
        AddProductCharges()
        ' ON CONFLICT DO NOTHING lets the seed run against a database that already holds these
        ' rows, instead of failing on a duplicate key.
        Exec("INSERT INTO SAM_tBusnsOprtnMst (OprtnId, PrdID) VALUES ('POP3', 'PPR2') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tAcctPayOutTypeEnt (PayOutTypeID) VALUES ('PPO1') ON CONFLICT DO NOTHING")
    End Sub

    <Fact>
    Public Sub KnownPayoutTypePassesAndUnknownFailsWithV031()
        Assert.Equal("-1", bl.FnChkPayIDExt("uid", "PPO1", "", "en-US")(0))
        AssertOutcome(bl.FnChkPayIDExt("uid", "NOPE_P", "", "en-US"), "0", "V031", "Payout Type is not valid.")
    End Sub

    <Fact>
    Public Sub DepositDebitProductAndOperationsOfTheirProductsPass()
        ' Arguments are debit product, debit operation, credit product, credit operation; PPR1
        ' with POP2 and PPR2 with POP3 is the combination that passes.
        Assert.Equal("-1", bl.FnValidate("uid", "PPR1", "POP2", "PPR2", "POP3", "", "en-US")(0))
    End Sub

    <Fact>
    Public Sub EachFailingProcedureGivesItsOwnMessage()
        ' Each call changes one argument of the passing combination, so the message pins down that
        ' field: a non-deposit debit product, an operation belonging to another product, an
        ' unknown credit product, then a credit operation of another product.
        AssertOutcome(bl.FnValidate("uid", "PPR2", "POP3", "PPR2", "POP3", "", "en-US"), "0", "P006", "DrProductId should be a Deposit products")
        AssertOutcome(bl.FnValidate("uid", "PPR1", "POP3", "PPR2", "POP3", "", "en-US"), "0", "P006", "DrBoId does not Exists")
        AssertOutcome(bl.FnValidate("uid", "PPR1", "POP2", "NOPE_P", "POP3", "", "en-US"), "0", "P006", "CrPrdID does not Exists")
        AssertOutcome(bl.FnValidate("uid", "PPR1", "POP2", "PPR2", "POP2", "", "en-US"), "0", "P006", "CrBOID does not Exists")
    End Sub
End Class
