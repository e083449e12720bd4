''' <summary>PDInvoice's jobs, through the real class as the server stand-in starts it.</summary>
Public Class PDInvoiceTests

    <Fact>
    Public Sub OpensAndBrowsesInvoices()
        ' Company 3 is the partner NewInvoice gives when no IDPartner is passed, so PARTNER.Name
        ' resolves to Acme.
        Dim host As New TestHost
        host.Sql("INSERT INTO GRCompany (ID, Name) VALUES (3, 'Acme')")
        Dim first = host.NewInvoice("ReferenceNo=A1")
        Dim second = host.NewInvoice("ReferenceNo=B2")

        ' The first record is the first invoice created, so its ID equals the one NewInvoice
        ' returned.
        Dim invoices = host.Server.InitObject("PDInvoice")
        Assert.IsType(Of PDInvoice)(invoices)
        Assert.Equal(2, invoices.Count)
        Assert.Equal(Of Object)(first, invoices.Field("ID"))
        Assert.Equal(Of Object)("Acme", invoices.Field("PARTNER.Name"))
        Assert.True(invoices.NextRec())
        Assert.Equal(Of Object)("B2", invoices.Field("ReferenceNo"))
        ' NextRec from the last invoice returns False and leaves EOF set.
        Assert.False(invoices.NextRec())
        Assert.True(invoices.EOF)
        ' Find's direction defaults to forward, so the search is started again from the first
        ' record.
        invoices.FirstRec()
        Assert.True(invoices.Find("ReferenceNo=B2"))
        Assert.Equal(Of Object)(second, invoices.Field("ID"))
    End Sub

    <Fact>
    Public Sub NewInvoiceIsSavedAsADocumentAndItsInvoiceRow()
        Dim host As New TestHost
        Dim invoice = host.Server.NewObject("PDInvoice")
        ' AddNew fills RefType with the object's own name before any field is set.
        invoice.AddNew()
        Assert.Equal(Of Object)("PDInvoice", invoice.Field("RefType"))
        invoice.Field("IDPartner") = 3
        invoice.Field("TotalAmount") = 121.5
        Assert.True(invoice.IsValid)
        Assert.True(invoice.Update())

        Dim id As Integer = invoice.Field("ID")
        ' Without a PartnerName the save writes a single space there, not NULL or an empty string.
        Assert.Equal({CObj(" ")}, host.Column("SELECT PartnerName FROM L_PDInvoice WHERE IDRef=@p0", id))
        ' Update also writes the GDocument row under the same ID and calls the host's
        ' GDocument.DocUpdate with DocObj=PDInvoice.
        Assert.Equal({CObj("PDInvoice")}, host.Column("SELECT RefType FROM GDocument WHERE ID=@p0", id))
        Assert.Contains("GDocument.DocUpdate DocObj=PDInvoice", host.Server.Calls)
        Dim saved = host.Open("PDInvoice", id)
        Assert.Equal(Of Object)(121.5, saved.Field("TotalAmount"))
        ' A new invoice is saved with BookState N and a DocGUID that parses as a Guid.
        Assert.Equal(Of Object)("N", saved.Field("BookState"))
        Dim guid As String = saved.Field("DocGUID")
        Assert.True(System.Guid.TryParse(guid, Nothing))

        ' An edit keeps the DocGUID and a partner name that is given.
        saved.Field("PartnerName") = "Acme"
        Assert.True(saved.Update())
        ' Only one invoice exists, so the unfiltered queries read just this one; the GUID from the
        ' first save must survive the edit.
        Assert.Equal({CObj("Acme")}, host.Column("SELECT PartnerName FROM L_PDInvoice"))
        Assert.Equal({CObj(guid)}, host.Column("SELECT DocGUID FROM GDocument"))
    End Sub

    <Fact>
    Public Sub IsValidNeedsAPartnerAndATaxIDForATaxAmount()
        Dim host As New TestHost
        Dim invoice = host.Server.NewObject("PDInvoice")
        invoice.AddNew()
        Assert.False(invoice.IsValid)
        ' The partner is checked first, and a new invoice has none.
        Assert.Equal(Of Object)("Err_PartnerIDNeeded", invoice.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription))

        invoice.Field("IDPartner") = 3
        ' CInt(0.6) is 1, so 0.6 counts as a tax amount and needs IDGRTax; CInt rounds halves to
        ' even, so 0.5 would also count as no tax.
        invoice.Field("TaxAmount") = 0.6
        Assert.False(invoice.IsValid)
        Assert.Equal(Of Object)("Err_TaxAmountWithoutTaxID", invoice.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription))
        ' CInt rounds: 0.4 counts as no tax.
        invoice.Field("TaxAmount") = 0.4
        Assert.True(invoice.IsValid)
        ' With IDGRTax set, the tax amount of 21 passes.
        invoice.Field("TaxAmount") = 21
        invoice.Field("IDGRTax") = 2
        Assert.True(invoice.IsValid)
    End Sub

    <Fact>
    Public Sub ACertifiedInvoiceFailsIsValidOnceUpdateHasReadTheFlag()
        Dim host As New TestHost
        ' IsCertified is set in the database after the invoice exists, so a newly opened object
        ' learns it only when Update reads it.
        Dim id = host.NewInvoice()
        host.Sql("UPDATE GDocument SET IsCertified=1")
        Dim invoice = host.Open("PDInvoice", id)
        ' Update's own result is not checked; it only loads the flag that IsValid then reports.
        invoice.Update()
        Assert.False(invoice.IsValid)
        Assert.Equal(Of Object)("Err_ChangeCertifiedDoc", invoice.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription))
    End Sub

    <Fact>
    Public Sub BankAccountChangeMovesUncertifiedVoucherRowsOfTheOldAccount()
        Dim host As New TestHost
        ' Saved without an account, the invoice and its payment rows hold NULL there.
        Assert.Equal(1, host.NewInvoice())
        ' Row 20 is on voucher 10 (OK, uncertified), row 21 on voucher 11 (state B), row 22
        ' already holds account 7, and row 23 is on certified voucher 12; each voucher has a
        ' booking.
        host.Sql("INSERT INTO GDocument (ID, RefType, DocName, BookState, IsCertified) VALUES (10, 'VDVoucher', 'VDBankOut', 'OK', 0), (11, 'VDVoucher', 'VDBankOut', 'B', 0), (12, 'VDVoucher', 'VDBankOut', 'OK', 1)",
                 "INSERT INTO VDVoucherRow (ID, IDVDVoucher, IDSourceDoc, IDBRAccount) VALUES (20, 10, 1, NULL), (21, 11, 1, NULL), (22, 10, 1, 7), (23, 12, 1, NULL)",
                 "INSERT INTO BBooking (IDDoc) VALUES (10), (11), (12)")

        Dim invoice = host.Open("PDInvoice", 1)
        invoice.Field("IDBRAccount") = 6
        Assert.True(invoice.IsValid AndAlso invoice.Update())

        ' Rows 20 and 21 move to 6; row 22 held another account and row 23's voucher is certified,
        ' so both stay.
        Assert.Equal({CObj(6L), 6L, 7L, Nothing}, host.Column("SELECT IDBRAccount FROM VDVoucherRow ORDER BY ID"))
        ' Moved vouchers change book state, OK to SE and B to N, while certified voucher 12 keeps
        ' OK.
        Assert.Equal({CObj("SE"), "N", "OK"}, host.Column("SELECT BookState FROM GDocument WHERE ID IN (10, 11, 12) ORDER BY ID"))
        ' Only voucher 12, which had no row moved, keeps its BBooking row.
        Assert.Equal({CObj(12L)}, host.Column("SELECT IDDoc FROM BBooking"))

        ' No account at all is written as NULL, and another account given later moves the rows again.
        invoice.Field("IDBRAccount") = 0
        ' The old account is now 6, so rows 20 and 21 go to NULL and row 22 keeps 7.
        Assert.True(invoice.Update())
        Assert.Equal({Nothing, Nothing, CObj(7L), Nothing}, host.Column("SELECT IDBRAccount FROM VDVoucherRow ORDER BY ID"))
        invoice.Field("IDBRAccount") = 8
        ' From NULL to 8 the same two rows follow; row 23 still stays NULL because its voucher is
        ' certified.
        Assert.True(invoice.Update())
        Assert.Equal({CObj(8L), 8L, 7L, Nothing}, host.Column("SELECT IDBRAccount FROM VDVoucherRow ORDER BY ID"))
    End Sub

    <Fact>
    Public Sub PartnerChangeIsRefusedOnABalanceDocElseDetachesThePayments()
        Dim host As New TestHost
        ' DocState F lets the later successful partner change be seen to empty the state.
        Assert.Equal(1, host.NewInvoice("DocState=F"))
        ' Row 20 pays the invoice with DocAmount 35 of Amount 40, plus PAmount 5 and DocPenalty 1;
        ' row 31 puts the invoice on balance document 30.
        host.Sql("INSERT INTO GDocument (ID, RefType, DocName, DocState, IDPartner) VALUES (10, 'VDVoucher', 'VDBankOut', 'F', 3), (30, 'VDVoucher', 'VDBalanceDoc', '', 3)",
                 "INSERT INTO VDVoucherRow (ID, IDVDVoucher, IDSourceDoc, Amount, DocAmount, PAmount, DocPenalty) VALUES (20, 10, 1, 40, 35, 5, 1), (31, 30, 1, 0, 0, 0, 0)")

        Dim invoice = host.Open("PDInvoice", 1)
        invoice.Field("IDPartner") = 4
        Assert.True(invoice.IsValid)
        ' IsValid passes, yet Update refuses while a VDBalanceDoc row still points at the invoice,
        ' and the stored partner stays 3.
        Assert.False(invoice.Update())
        Assert.Equal(Of Object)("Err_UsedOnVDBalanceDoc", invoice.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription))
        Assert.Equal({CObj(3L)}, host.Column("SELECT IDPartner FROM PDInvoice"))

        host.Sql("DELETE FROM VDVoucherRow WHERE ID=31")
        ' Opened again after the refusal, and the same change is saved.
        invoice = host.Open("PDInvoice", 1)
        invoice.Field("IDPartner") = 4
        Assert.True(invoice.Update())
        Assert.Equal({CObj(4L)}, host.Column("SELECT IDPartner FROM PDInvoice"))
        Assert.Equal({CObj("")}, host.Column("SELECT DocState FROM PDInvoice"))
        ' Detaching points row 20 at its own voucher 10, sets DocAmount to the row's Amount 40 and
        ' clears PAmount and DocPenalty.
        Assert.Equal({CObj(10L), 40L, 0L, 0L}, host.Server.Connection.Query("SELECT IDSourceDoc, DocAmount, PAmount, DocPenalty FROM VDVoucherRow").Single().Values)
        ' The paying voucher's state is emptied and IsChanged set.
        Assert.Equal({CObj(""), 1L}, host.Server.Connection.Query("SELECT DocState, IsChanged FROM GDocument WHERE ID=10").Single().Values)
    End Sub

    <Fact>
    Public Sub DeleteRefusesACertifiedInvoiceAndOneOnABalanceDoc()
        Dim host As New TestHost
        Dim id = host.NewInvoice()
        host.Sql("UPDATE GDocument SET IsCertified=1")
        ' The exception's message is the error key itself.
        Assert.Equal("Err_DeleteCertifiedDoc", Assert.ThrowsAny(Of Exception)(Function() host.Open("PDInvoice", id).Delete()).Message)

        ' Uncertified again, the invoice is now paid by a row of balance document 30, which also
        ' stops the delete.
        host.Sql("UPDATE GDocument SET IsCertified=0",
                 "INSERT INTO GDocument (ID, RefType, DocName) VALUES (30, 'VDVoucher', 'VDBalanceDoc')",
                 "INSERT INTO VDVoucherRow (IDVDVoucher, IDSourceDoc) VALUES (30, 1)")
        Assert.Equal("Err_UsedOnVDBalanceDoc", Assert.ThrowsAny(Of Exception)(Function() host.Open("PDInvoice", id).Delete()).Message)
        ' Both refusals leave the invoice in place.
        Assert.Equal(1, host.Column("SELECT ID FROM PDInvoice").Count)
    End Sub

    ''' <summary>
    ''' answers feeds the host's replies to the questions the invoice asks.
    ''' </summary>
    Private Shared Function InvoiceWithPaymentAndLinks(ByVal answers As String) As TestHost
        Dim host As New TestHost(answers)
        Assert.Equal(1, host.NewInvoice())
        ' Voucher 10 pays the invoice, and receipt 40 and CADocument 41 both link to invoice 1.
        host.Sql("INSERT INTO GDocument (ID, RefType, DocName, DocState) VALUES (10, 'VDVoucher', 'VDBankOut', 'F'), (40, 'PDReceiptD', '', '')",
                 "INSERT INTO VDVoucherRow (ID, IDVDVoucher, IDSourceDoc, Amount, DocAmount, PAmount, DocPenalty) VALUES (20, 10, 1, 40, 35, 5, 1)",
                 "INSERT INTO L_PDReceiptD VALUES (40, 1)",
                 "INSERT INTO CADocument VALUES (41, 1)")
        ' Whatever the answer, the delete succeeds, asks Mes_DisconnectPayment, removes the
        ' L_PDInvoice and GDocument rows and sets both links to NULL.
        Assert.True(host.Open("PDInvoice", 1).Delete())
        Assert.Contains("Mes_DisconnectPayment", host.Output.ToString())
        Assert.Empty(host.Column("SELECT IDRef FROM L_PDInvoice"))
        Assert.Empty(host.Column("SELECT ID FROM GDocument WHERE ID=1"))
        Assert.Equal({Nothing}, host.Column("SELECT IDPDInvoice FROM PDReceiptD"))
        Assert.Equal({Nothing}, host.Column("SELECT IDPDInvoice FROM CADocument"))
        Return host
    End Function

    <Fact>
    Public Sub DeleteAnsweredYesResetsThePaymentsAndClearsTheLinks()
        Dim host = InvoiceWithPaymentAndLinks("y")
        ' Yes detaches the payment as a partner change does: IDSourceDoc 10, DocAmount from Amount
        ' 40, PAmount and DocPenalty 0.
        Assert.Equal({CObj(10L), 40L, 0L, 0L}, host.Server.Connection.Query("SELECT IDSourceDoc, DocAmount, PAmount, DocPenalty FROM VDVoucherRow").Single().Values)
        Assert.Equal({CObj("")}, host.Column("SELECT DocState FROM GDocument WHERE ID=10"))
        ' The voucher's AfterUpdate runs through the host with DocObj=VDBankOut.
        Assert.Contains("VDBankOut.AfterUpdate DocObj=VDBankOut", host.Server.Calls)
    End Sub

    <Fact>
    Public Sub DeleteAnsweredNoKeepsThePayments()
        Dim host = InvoiceWithPaymentAndLinks("n")
        ' No leaves row 20 pointing at the deleted invoice 1 with DocAmount 35, and no AfterUpdate
        ' is called at all.
        Assert.Equal({CObj(1L), 35L}, host.Server.Connection.Query("SELECT IDSourceDoc, DocAmount FROM VDVoucherRow").Single().Values)
        Assert.DoesNotContain(host.Server.Calls, Function(c) c.Contains("AfterUpdate"))
    End Sub

    <Fact>
    Public Sub AfterUpdateKeepsOneDirectRelationToTheOrder()
        Dim host As New TestHost
        Assert.Equal(1, host.NewInvoice("IDPDOrder=50"))
        ' This relation names order 51, not the invoice's order 50.
        host.Sql("INSERT INTO GDocRel (SessionID, PrevDocName, NextDocName, IDPrevDoc, IDNextDoc) VALUES (0, 'PDOrder', 'PDInvoice', 51, 1)")
        Dim invoice = host.Open("PDInvoice", 1)
        invoice.Execute("AfterUpdate", host.Params(1))
        ' The second run must not add a duplicate: one relation from order 50 remains and the one
        ' from 51 is gone.
        invoice.Execute("AfterUpdate", host.Params(1))
        Assert.Equal({CObj(50L)}, host.Column("SELECT IDPrevDoc FROM GDocRel"))
        ' AfterUpdate forwards to GDocument.AfterUpdate with the given params plus
        ' DocObj=PDInvoice.
        Assert.Contains("GDocument.AfterUpdate ID.1=1 CallBack=ConsoleCallback DocObj=PDInvoice", host.Server.Calls)

        ' A relation through a document that came from the order is enough.
        host = New TestHost
        host.NewInvoice("IDPDOrder=50")
        ' Order 50 reaches the invoice through receipt 70.
        host.Sql("INSERT INTO GDocRel (SessionID, PrevDocName, NextDocName, IDPrevDoc, IDNextDoc) VALUES (0, 'PDOrder', 'PDReceiptD', 50, 70), (0, 'PDReceiptD', 'PDInvoice', 70, 1)")
        host.Open("PDInvoice", 1).Execute("AfterUpdate", host.Params(1))
        ' No direct order relation is added, so the two rows remain.
        Assert.Equal(2, host.Column("SELECT ID FROM GDocRel").Count)
    End Sub

    ''' <summary>Invoice 1 of partner 3, linked from a goods receipt of the given partner.</summary>
    Private Shared Function AfterUpdateOnAReceipt(ByVal answers As String, ByVal partner As Integer, Optional ByVal certified As Integer = 0, Optional ByVal askDocRel As String = "") As TestHost
        Dim host As New TestHost(answers)
        host.NewInvoice()
        ' Receipt 60 gets the given partner and IsCertified value, while invoice 1 has partner 3.
        host.Server.Connection.Run("INSERT INTO GDocument (ID, RefType, IDPartner, IsCertified) VALUES (60, 'PDReceiptD', @p0, @p1)", partner, certified)
        ' An empty AskDocRel leaves the question to be asked; AlwaysNo answers it in advance.
        host.Server.Connection.Run("INSERT INTO SAFOption VALUES (1, 'PDInvoice', 'AskDocRel', @p0)", askDocRel)
        host.Sql("INSERT INTO L_PDReceiptD VALUES (60, 1)",
                 "INSERT INTO GDocRel (SessionID, PrevDocName, NextDocName, IDPrevDoc, IDNextDoc) VALUES (0, 'PDReceiptD', 'PDInvoice', 60, 1)")
        host.Open("PDInvoice", 1).Execute("AfterUpdate", host.Params(1))
        Return host
    End Function

    <Fact>
    Public Sub AfterUpdateAsksWhetherToRecreateTheReceipt()
        ' No, with another partner: the receipt and its relation are unlinked.
        Dim host = AfterUpdateOnAReceipt("n", 9)
        ' With partner 9 against 3, both the recreate question and a partner-mismatch message are
        ' shown.
        Assert.Contains("Mes_RecreateSDConsignmD", host.Output.ToString())
        Assert.Contains("Mes_GRCompanyMismatch", host.Output.ToString())
        Assert.Equal({Nothing}, host.Column("SELECT IDPDInvoice FROM L_PDReceiptD"))
        Assert.Empty(host.Column("SELECT ID FROM GDocRel"))
        ' No, with the same partner: nothing changes.
        host = AfterUpdateOnAReceipt("n", 3)
        ' With matching partner 3 and the answer No, the link to invoice 1 stays.
        Assert.Equal({CObj(1L)}, host.Column("SELECT IDPDInvoice FROM L_PDReceiptD"))
        ' Yes: the receipt is created again, without UI.
        host = AfterUpdateOnAReceipt("y", 9)
        ' The receipt is recreated through the host's GDocument.CreateDocument from this invoice.
        Assert.Contains(host.Server.Calls, Function(c) c.StartsWith("GDocument.CreateDocument") AndAlso c.Contains("NoUI=True SourceDoc=PDInvoice TargetDoc=PDReceiptD"))
        ' AlwaysNo: no question, and another partner's receipt is unlinked.
        host = AfterUpdateOnAReceipt("", 9, askDocRel:="AlwaysNo")
        Assert.DoesNotContain("Mes_RecreateSDConsignmD", host.Output.ToString())
        Assert.Equal({Nothing}, host.Column("SELECT IDPDInvoice FROM L_PDReceiptD"))
        ' A certified receipt is only told about.
        host = AfterUpdateOnAReceipt("", 9, certified:=1)
        ' Certified receipt 60 is neither asked about nor unlinked, although its partner 9
        ' differs.
        Assert.Contains("Mes_NoRecreate_IsCertified", host.Output.ToString())
        Assert.DoesNotContain("Mes_RecreateSDConsignmD", host.Output.ToString())
        Assert.Equal({CObj(1L)}, host.Column("SELECT IDPDInvoice FROM L_PDReceiptD"))
    End Sub

    <Fact>
    Public Sub AfterUpdateEmptiesTheStateOfAFinishedInvoiceWithAnOpenBalance()
        Dim host As New TestHost
        ' A finished invoice of 100 with no payment leaves all 100 open.
        host.NewInvoice("DocState=F", "TotalAmount=100")
        host.Open("PDInvoice", 1).Execute("AfterUpdate", host.Params(1))
        Assert.Contains(host.Server.Calls, Function(c) c.StartsWith("GDocument.SetStateToEmpty"))

        host = New TestHost
        host.NewInvoice("DocState=F", "TotalAmount=100")
        ' One voucher row of DocAmount 100 covers the whole total, so nothing is open and the
        ' state stays.
        host.Sql("INSERT INTO GDocument (ID, RefType, DocState) VALUES (10, 'VDVoucher', '')",
                 "INSERT INTO VDVoucherRow (IDVDVoucher, IDSourceDoc, DocAmount) VALUES (10, 1, 100)")
        host.Open("PDInvoice", 1).Execute("AfterUpdate", host.Params(1))
        Assert.DoesNotContain(host.Server.Calls, Function(c) c.StartsWith("GDocument.SetStateToEmpty"))
    End Sub

    ''' <summary>A created invoice R-1 of 250 and two unmatched payments with that reference.</summary>
    Private Shared Function JoinCreatedInvoice(ByVal checkPenalty As Integer, ByVal ParamArray params() As String) As TestHost
        Dim host As New TestHost
        ' Vouchers 10 (100) and 11 (250) carry reference R-1 and rows pointing at their own
        ' vouchers, so neither pays an invoice yet.
        host.NewInvoice("ReferenceNo=R-1", "TotalAmountBase=250")
        host.Server.Connection.Run("INSERT INTO SAFOption VALUES (1, 'VDVoucher', 'JoinCreatedInvoice', 1), (1, 'VDVoucher', 'CheckPenalty', @p0)", checkPenalty)
        host.Sql("INSERT INTO GDocument (ID, RefType, DocState, ReferenceNo, TotalAmountBase) VALUES (10, 'VDVoucher', '', 'R-1', 100), (11, 'VDVoucher', '', 'R-1', 250)",
                 "INSERT INTO VDVoucherRow (ID, IDVDVoucher, IDSourceDoc, AmountBase) VALUES (20, 10, 10, 100), (21, 11, 11, 250)")
        ' Any extra name=value params, such as IsCreated=1, are added beside ID 1.
        host.Open("PDInvoice", 1).Execute("AfterUpdate", host.Params(1, params))
        Return host
    End Function

    <Fact>
    Public Sub AfterUpdateJoinsACreatedInvoiceToItsPayment()
        Dim host = JoinCreatedInvoice(0, "IsCreated=1")
        ' Only row 21, whose AmountBase 250 equals the invoice's base total, is joined to invoice
        ' 1; row 20 of 100 stays with its voucher.
        Assert.Equal({CObj(10L), 1L}, host.Column("SELECT IDSourceDoc FROM VDVoucherRow ORDER BY ID"))
        ' With CheckPenalty 0 the joined invoice is then set finished.
        Assert.Contains(host.Server.Calls, Function(c) c.StartsWith("GDocument.SetStateToFinished"))

        host = JoinCreatedInvoice(1, "IsCreated=1")
        Assert.Equal({CObj(10L), 1L}, host.Column("SELECT IDSourceDoc FROM VDVoucherRow ORDER BY ID"))
        ' CheckPenalty 1 still joins but does not finish the invoice.
        Assert.DoesNotContain(host.Server.Calls, Function(c) c.StartsWith("GDocument.SetStateToFinished"))

        host = JoinCreatedInvoice(0)
        ' Without IsCreated nothing is joined.
        Assert.Equal({CObj(10L), 11L}, host.Column("SELECT IDSourceDoc FROM VDVoucherRow ORDER BY ID"))
    End Sub

    <Fact>
    Public Sub AfterUpdateEntersVouchersInBookStateSE()
        Dim host As New TestHost
        host.NewInvoice()
        ' Voucher 10 is booked SE and voucher 11 OK; both pay invoice 1.
        host.Sql("INSERT INTO GDocument (ID, RefType, BookState) VALUES (10, 'VDVoucher', 'SE'), (11, 'VDVoucher', 'OK')",
                 "INSERT INTO VDVoucherRow (IDVDVoucher, IDSourceDoc) VALUES (10, 1), (11, 1)")
        host.Open("PDInvoice", 1).Execute("AfterUpdate", host.Params(1))
        ' Only voucher 10 is entered: one ExecuteSP with its ID as first argument, 1 as third, and
        ' the second and fourth empty.
        Assert.Equal({"SAFConnect.ExecuteSP Name=GDocument_EnterDocuments SPParams.1=10 SPParams.2= SPParams.3=1 SPParams.4="},
                     host.Server.Calls.Where(Function(c) c.Contains("ExecuteSP")))
    End Sub

    ''' <summary>Invoice 1 of 100.55 in all currencies, due on 2026-12-10 with 0.1 % a day.</summary>
    Private Shared Function InvoiceForBalance(Optional ByVal total As String = "100.55") As TestHost
        Dim host As New TestHost
        ' The three totals are equal, so every currency's due amount can be checked against the
        ' same numbers.
        host.NewInvoice("TotalAmount=" & total, "TotalAmountBase=" & total, "TotalAmountRef=" & total, "PromptDate=2026-12-10", "PenaltyPercent=0.1")
        Return host
    End Function

    Private Shared Sub Pay(ByVal host As TestHost, ByVal id As Integer, ByVal day As String, ByVal amount As Decimal, Optional ByVal pAmountBase As Decimal = 0)
        ' Each payment is a finished voucher dated day whose one row pays invoice 1; AmountBase
        ' takes amount plus pAmountBase, which PAmountBase records separately.
        host.Server.Connection.Run("INSERT INTO GDocument (ID, RefType, DocState, DocDate) VALUES (@p0, 'VDVoucher', 'F', @p1)", id, day)
        host.Server.Connection.Run("INSERT INTO VDVoucherRow (IDVDVoucher, IDSourceDoc, DocAmount, AmountBase, AmountRef, PAmountBase) VALUES (@p0, 1, @p1, @p2, @p1, @p3)", id, amount, amount + pAmountBase, pAmountBase)
    End Sub

    <Fact>
    Public Sub GetBalanceWithoutPaymentsChargesPenaltyUpToToday()
        Dim host As New TestHost
        ' Ten days late at 0.1 % a day on 100 gives 100 × 0.1 / 100 × 10 = 1, so DueAmount is 101.
        host.NewInvoice("TotalAmount=100", "PromptDate=" & Today.AddDays(-10).ToString("yyyy-MM-dd"), "PenaltyPercent=0.1")
        Dim params = host.Params(1, "ComputePenalty=1")
        ' An unpaid invoice returns Nothing; the results come back in params.
        Assert.Null(host.Server.NewObject("PDInvoice").Execute("GetBalance", params))
        Assert.Equal(Of Object)(101D, SAFServFunctions.ParamsValue(params, "DueAmount"))
        ' No TotalAmountBase is given, so the base balance is 0 and takes no penalty.
        Assert.Equal(Of Object)(0D, SAFServFunctions.ParamsValue(params, "DueAmountBase"))
    End Sub

    <Fact>
    Public Sub GetBalanceOfAPaidInvoiceIsTrueAndWritesNoDueAmount()
        Dim host = InvoiceForBalance()
        ' 40 + 60.55 = 100.55 equals the total, so the invoice counts as paid; the extra 2 in the
        ' later payment's base amount does not change that.
        Pay(host, 11, "2026-12-20", 60.55D, pAmountBase:=2)
        Pay(host, 10, "2026-12-05", 40)
        Dim params = host.Params(1)
        ' A paid invoice returns True and creates no DueAmount node.
        Assert.Equal(Of Object)(True, host.Server.NewObject("PDInvoice").Execute("GetBalance", params))
        Assert.False(params.Exists("DueAmount"))
    End Sub

    <Fact>
    Public Sub GetBalanceChargesPenaltyOnTheBalanceOpenBeforeEachPayment()
        Dim host = InvoiceForBalance()
        ' Inserted out of date order: 40 is paid five days before the prompt date, so only 60.55
        ' stays open for the ten days until the later payment. Taken in insertion order, 100.55
        ' would be open those ten days, giving 1.0055, rounded 1.01.
        Pay(host, 11, "2026-12-20", 60.55D)
        Pay(host, 10, "2026-12-05", 40)
        Dim params = host.Params(1, "ComputePenalty=True")
        Assert.Null(host.Server.NewObject("PDInvoice").Execute("GetBalance", params))
        ' 60.55 open for 10 days at 0.1 % is 0.6055, rounded half away from zero.
        Assert.Equal(Of Object)(0.61D, SAFServFunctions.ParamsValue(params, "DueAmount"))
        Assert.Equal(Of Object)(0.61D, SAFServFunctions.ParamsValue(params, "DueAmountRef"))
    End Sub

    <Fact>
    Public Sub GetBalanceOfANegativeTotalTakesNoPenalty()
        Dim host = InvoiceForBalance("-100")
        ' Paid ten days late, yet a negative total takes no penalty: -100 minus -30 paid leaves
        ' -70.
        Pay(host, 10, "2026-12-20", -30)
        Dim params = host.Params(1, "ComputePenalty=True")
        host.Server.NewObject("PDInvoice").Execute("GetBalance", params)
        Assert.Equal(Of Object)(-70D, SAFServFunctions.ParamsValue(params, "DueAmount"))
    End Sub

    <Fact>
    Public Sub GetBalanceReadsTheDocObjBeforeTheID()
        Dim host = InvoiceForBalance()
        ' The other invoice has total 7, no payment and no prompt date.
        Dim other = host.NewInvoice("TotalAmount=7")
        Dim params = host.Params(1)
        ' A DocObj in params takes precedence over ID 1, so the balance is that of the other
        ' invoice.
        SAFServFunctions.ParamsValue(params, "DocObj") = host.Open("PDInvoice", other)
        host.Server.NewObject("PDInvoice").Execute("GetBalance", params)
        Assert.Equal(Of Object)(7D, SAFServFunctions.ParamsValue(params, "DueAmount"))
    End Sub

    <Fact>
    Public Sub ChangeDealStateSwitchesTypeAndSeriesBothWays()
        Dim host As New TestHost
        host.NewInvoice()
        host.NewInvoice()
        ' The P options give type 7 and series 8; the plain ones give type 1 and series 2.
        host.Sql("INSERT INTO SAFOption VALUES (1, 'PDInvoice', 'GRDocTypeP', '7'), (1, 'PDInvoice', 'GRDocSeriesP', '8'), (1, 'PDInvoice', 'GRDocType', '1'), (1, 'PDInvoice', 'GRDocSeries', '2')")
        Dim params = host.Params(1)
        ' ID.2 adds invoice 2 beside the ID 1 that Params(1) holds.
        SAFServFunctions.ParamsValue(params, "ID", "2") = 2
        ' Both invoices switch to deal state P with the P type and series, and ReturnID reports
        ' the first ID.
        Assert.Equal(Of Object)(True, host.Server.NewObject("PDInvoice").Execute("ChangeDealState", params))
        Assert.Equal(Of Object)(1, SAFServFunctions.ParamsValue(params, "ReturnID"))
        Assert.Equal({"P|7|8", "P|7|8"}, host.Column("SELECT DealState || '|' || IDGRDocType || '|' || IDGRDocSeries FROM GDocument ORDER BY ID"))
        ' Notifications go to ID 1001: a start, three process steps for two IDs, and an end.
        Assert.Equal("Notify 1001 enuSAFStartProcess 11|Notify 1001 enuSAFProcess|Notify 1001 enuSAFProcess|Notify 1001 enuSAFProcess|Notify 1001 enuSAFEndProcess",
                     host.Output.ToString().Trim().Replace(vbCrLf, vbLf).Replace(vbLf, "|"))

        ' Run again on the same params, the switch goes back to an empty state with type 1 and
        ' series 2.
        host.Server.NewObject("PDInvoice").Execute("ChangeDealState", params)
        Assert.Equal({"|1|2", "|1|2"}, host.Column("SELECT DealState || '|' || IDGRDocType || '|' || IDGRDocSeries FROM GDocument ORDER BY ID"))
    End Sub

    <Fact>
    Public Sub ChangeDealStateSavesNothingWithoutTheOptions()
        Dim host As New TestHost
        host.NewInvoice()
        ' Without the type and series options nothing is saved, and DealState stays empty.
        host.Server.NewObject("PDInvoice").Execute("ChangeDealState", host.Params(1))
        Assert.Equal({CObj("")}, host.Column("SELECT DealState FROM GDocument"))
    End Sub

    <Fact>
    Public Sub ChangeDealStateNotifiesAboutTenTimesForManyIDs()
        Dim host As New TestHost
        Dim params = host.Params(0)
        ' With ID 0 from Params(0), the loop brings the list to 25 IDs; none names an invoice, so
        ' only the notifications are checked.
        For i = 2 To 25
            SAFServFunctions.ParamsValue(params, "ID", CStr(i)) = 0
        Next
        host.Server.NewObject("PDInvoice").Execute("ChangeDealState", params)
        ' 25 IDs notify every second one (1, 3, …, 25), then once at the end.
        Assert.Equal(14, host.Output.ToString().Split(vbLf).Where(Function(l) l.Contains("enuSAFProcess")).Count())
    End Sub

    <Fact>
    Public Sub UpdateTableStrucMovesTheSellerIntoCompanyFields()
        Dim host As New TestHost
        ' Company 3 is the invoices' partner and 9 a separate seller; LastStrucChange 36000 lets
        ' the conversion run, while 36998 in the next test does not.
        host.Sql("INSERT INTO SAFOption VALUES (0, 'Database', 'LastStrucChange', 36000)",
                 "INSERT INTO GRCompany VALUES (3, 'Acme', 'Main St'), (9, 'Seller Co', 'Seller St')")
        host.NewInvoice()
        host.NewInvoice()
        ' Invoice 1 has seller 9 with no name but its own address; invoice 2 has a seller name but
        ' neither an address nor a seller ID.
        host.Sql("UPDATE L_PDInvoice SET SellerName='', SellerAddr='Own addr', IDSeller=9 WHERE IDRef=1",
                 "UPDATE L_PDInvoice SET SellerName='S2', SellerAddr='', IDSeller=NULL WHERE IDRef=2")
        Dim invoice = host.Server.NewObject("PDInvoice")
        invoice.Execute("UpdateTableStruc", host.Params(0, "Action=Update_Table"))
        ' Run twice, the temporary table still holds one row per invoice.
        invoice.Execute("UpdateTableStruc", host.Params(0, "Action=Update_Table"))
        Assert.Equal(2, host.Column("SELECT ID FROM tmpL_PDInvoice").Count)

        invoice.Execute("UpdateTableStruc", host.Params(0, "Action=Update_View"))
        ' Invoice 1 takes seller 9 as company, with its name from GRCompany and its own address;
        ' invoice 2 falls back to partner 3 for company and address but keeps the name S2.
        Assert.Equal({"9|Acme|Main St|Seller Co|Own addr", "3|Acme|Main St|S2|Main St"},
                     host.Column("SELECT IDGRCompany || '|' || PartnerName || '|' || PartnerAddr || '|' || CompanyName || '|' || CompanyAddr FROM PDInvoice ORDER BY ID"))
        ' Update_View drops the temporary table afterwards.
        Assert.Empty(host.Column("SELECT name FROM sqlite_master WHERE name='tmpL_PDInvoice'"))
        ' Each of the three calls is also passed on to the data object.
        Assert.Equal(3, host.Server.Calls.Where(Function(c) c.StartsWith("PDInvoice.UpdateTableStruc")).Count())
    End Sub

    <Fact>
    Public Sub UpdateTableStrucOfANewerDatabaseOnlyGoesOnToTheDataObject()
        Dim host As New TestHost
        ' On this database the conversion does nothing, and the only call recorded is the
        ' pass-through.
        host.Sql("INSERT INTO SAFOption VALUES (0, 'Database', 'LastStrucChange', 36998)")
        host.Server.NewObject("PDInvoice").Execute("UpdateTableStruc", host.Params(0, "Action=Update_Table"))
        Assert.Empty(host.Column("SELECT name FROM sqlite_master WHERE name='tmpL_PDInvoice'"))
        Assert.Equal({"PDInvoice.UpdateTableStruc ID.1=0 CallBack=ConsoleCallback Action=Update_Table"}, host.Server.Calls)
    End Sub

    <Theory>
    <InlineData("CreateBankOutgo", "VDVoucher.CreateVoucher", "VTypeName=VDBankOut")>
    <InlineData("CreateCashOutgo", "VDVoucher.CreateVoucher", "VTypeName=VDCashOut")>
    <InlineData("CreateReceiptD", "GDocument.CreateDocument", "SourceDoc=PDInvoice TargetDoc=PDReceiptD")>
    <InlineData("CreateBDBookingO", "GDocument.CreateDocument", "SourceDoc=PDInvoice TargetDoc=BDBookingO")>
    <InlineData("CreateVDBalanceDoc", "VDBalanceDoc.CreateVDBalanceDoc", "RefType=PDInvoice")>
    <InlineData("ChangeCurrency", "GDocument.ChangeCurrency", "")>
    Public Sub CreateActionsCallTheHostObject(ByVal action As String, ByVal hostCall As String, ByVal added As String)
        Dim host As New TestHost
        host.NewInvoice()
        ' Calls are cleared so only the action's call is compared; Trim drops the trailing space
        ' when nothing is added.
        host.Server.Calls.Clear()
        host.Open("PDInvoice", 1).Execute(action, host.Params(1))
        Assert.Equal({(hostCall & " ID.1=1 CallBack=ConsoleCallback " & added).Trim()}, host.Server.Calls)
    End Sub

    <Fact>
    Public Sub AttributesTellRelationsIndexesAndDocument()
        Dim host As New TestHost
        Dim invoice = host.Server.NewObject("PDInvoice")
        Dim relations As Object(,) = invoice.Attributes(ISAFObjectAttributeEnum.SAFObjectsRelation)
        ' Forty relations, each a row of object, field and flag; row 5 is the voucher rows that
        ' point at the invoice through IDSOURCEDOC, and the last is VPIKMDInf.
        Assert.Equal(40, relations.GetLength(0))
        Assert.Equal({CObj("VDVoucherRow"), "IDSOURCEDOC", True}, {relations(5, 0), relations(5, 1), relations(5, 2)})
        Assert.Equal(Of Object)("VPIKMDInf", relations(39, 0))
        Dim info As ISAFParams = invoice.Attributes(ISAFObjectAttributeEnum.SAFParamsInfo)
        ' The params info names the primary key under Primary and lists each index's fields as
        ' Field_n children.
        Assert.Equal(Of Object)("IDREF", SAFServFunctions.ParamsValue(info, "Primary"))
        Assert.Equal(Of Object)("IDPDORDER", SAFServFunctions.ParamsValue(info, "I_PDInvoice_IDPDORDER", "Field_1"))
        Assert.Equal(Of Object)(True, invoice.Attributes(ISAFObjectAttributeEnum.SAFIsDocument))
        ' The main table name comes in capitals.
        Assert.Equal(Of Object)("L_PDINVOICE", invoice.Attributes(ISAFObjectAttributeEnum.SAFMainTableName))
    End Sub

    <Fact>
    Public Sub DottedFieldSetReachesTheLinkedObject()
        Dim host As New TestHost
        host.NewInvoice()
        host.Sql("INSERT INTO PDInvoiceRow (IDPDInvoice, Name) VALUES (1, 'Widget')")
        Dim invoice = host.Open("PDInvoice", 1)
        ' The dotted set goes to the row object behind PDINVOICEROW, and the same dotted read
        ' returns the new name.
        invoice.Field("PDINVOICEROW.Name") = "Changed"
        Assert.IsType(Of PDInvoiceRow)(invoice.Field("PDINVOICEROW"))
        Assert.Equal(Of Object)("Changed", invoice.Field("PDINVOICEROW.Name"))
        ' After the dotted set, SAFVariant reads True.
        Assert.Equal(Of Object)(True, invoice.Attributes(ISAFObjectAttributeEnum.SAFVariant))
    End Sub

    <Fact>
    Public Sub UnknownActionsGoToTheDataObject()
        Dim host As New TestHost
        ' An action the invoice does not handle goes to the data object under PDInvoice, and its
        ' result True comes back.
        Assert.Equal(Of Object)(True, host.Server.NewObject("PDInvoice").Execute("Recalculate", host.Params(0)))
        Assert.Equal({"PDInvoice.Recalculate ID.1=0 CallBack=ConsoleCallback"}, host.Server.Calls)
    End Sub

End Class
