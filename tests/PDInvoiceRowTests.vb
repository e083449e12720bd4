''' <summary>PDInvoiceRow's jobs, through the real class as the server stand-in starts it.</summary>
Public Class PDInvoiceRowTests

    ''' <summary>Invoice 1 with rows B (SortNo 2), A (SortNo 1) and C (SortNo 2), and a row of invoice 2.</summary>
    Private Shared Function InvoiceWithRows() As TestHost
        Dim host As New TestHost
        host.NewInvoice()
        host.Sql("INSERT INTO GRArticle VALUES (7, 'S')",
                 "INSERT INTO PDInvoiceRow (ID, IDPDInvoice, SortNo, Name, IDGRArticle) VALUES (1, 1, 2, 'B', 7), (2, 1, 1, 'A', 7), (3, 1, 2, 'C', 7), (4, 2, 0, 'D', 7)")
        Return host
    End Function

    Private Shared Function Rows(ByVal host As TestHost) As ISAFObject
        ' Reading the PDINVOICEROW field of an opened invoice gives a row object already on that
        ' invoice's rows, which the first test checks is a PDInvoiceRow.
        Return host.Open("PDInvoice", 1).Field("PDINVOICEROW")
    End Function

    <Fact>
    Public Sub OpensAnInvoicesRowsBySortNoOnTheFirstRow()
        Dim host = InvoiceWithRows()
        Dim invoiceRows = Rows(host)
        Assert.IsType(Of PDInvoiceRow)(invoiceRows)
        Assert.Equal(3, invoiceRows.Count)
        Dim names As New List(Of String)
        ' Walks until EOF, so NextRec from the last row must set EOF. The expected order is SortNo
        ' 1 first, then the two SortNo 2 rows with B (ID 1) before C (ID 3).
        While Not invoiceRows.EOF
            names.Add(invoiceRows.Field("Name"))
            invoiceRows.NextRec()
        End While
        Assert.Equal({"A", "B", "C"}, names)

        ' A row object from NewObject takes Order and Filter before Init and starts on the first
        ' record of that order.
        Dim byName = host.Server.NewObject("PDInvoiceRow")
        byName.Order = "Name DESC"
        ' Without the filter, D of invoice 2 would lead under Name DESC; with it, C does.
        byName.Filter = "IDPDInvoice=1"
        byName.Init()
        Assert.Equal(Of Object)("C", byName.Field("Name"))
    End Sub

    <Fact>
    Public Sub AddNewTakesTheNextSortNo()
        Dim invoiceRows = Rows(InvoiceWithRows())
        ' Invoice 1's highest SortNo is 2, so the new row gets 2 + 1 = 3.
        invoiceRows.AddNew()
        Assert.Equal(Of Object)(3, invoiceRows.Field("SortNo"))

        ' A fresh host's only invoice has no rows, so SortNo starts from 1.
        Dim host As New TestHost
        host.NewInvoice()
        invoiceRows = Rows(host)
        invoiceRows.AddNew()
        Assert.Equal(Of Object)(1, invoiceRows.Field("SortNo"))
    End Sub

    <Fact>
    Public Sub IsValidNeedsAnAmountOrQuantityAndAnArticle()
        Dim host = InvoiceWithRows()
        Dim row = host.Server.NewObject("PDInvoiceRow")
        ' A new row with neither amount nor quantity fails on that check before the article is
        ' looked at.
        row.AddNew()
        Assert.False(row.IsValid)
        Assert.Equal(Of Object)("Err_AOrQValueNeeded", row.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription))
        ' AltQuantity alone passes the amount-or-quantity check, so the error moves on to the
        ' missing article.
        row.Field("AltQuantity") = 1
        Assert.False(row.IsValid)
        Assert.Equal(Of Object)("Err_ArticleIDNeeded", row.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription))
        row.Field("IDGRArticle") = 7
        Assert.True(row.IsValid)
        ' With article 7 set, the row reports that article's type S.
        Assert.Equal(Of Object)("S", row.Field("ArticleType"))
        ' An ArticleType set by hand survives the next IsValid instead of being reset to S.
        row.Field("ArticleType") = "M"
        Assert.True(row.IsValid)
        Assert.Equal(Of Object)("M", row.Field("ArticleType"))
    End Sub

    <Fact>
    Public Sub UpdateRoundsTheAmountHalfAwayFromZeroAndDeleteRemovesTheRow()
        Dim host = InvoiceWithRows()
        Dim row = host.Open("PDInvoiceRow", 1)
        row.Field("Amount") = 10.005
        Assert.True(row.Update())
        ' -0.125 lies exactly halfway; away from zero gives -0.13 where rounding to even would
        ' give -0.12. Both the stored column and a freshly opened row must show it.
        row.Field("Amount") = -0.125
        Assert.True(row.Update())
        Assert.Equal({CObj(-0.13)}, host.Column("SELECT Amount FROM PDInvoiceRow WHERE ID=1"))
        Assert.Equal(Of Object)(-0.13, host.Open("PDInvoiceRow", 1).Field("Amount"))

        ' Only row 2 goes; SQLite returns the IDs as Long, hence 1L.
        Assert.True(host.Open("PDInvoiceRow", 2).Delete())
        Assert.Equal({CObj(1L), 3L, 4L}, host.Column("SELECT ID FROM PDInvoiceRow ORDER BY ID"))
    End Sub

    <Fact>
    Public Sub GetStateReferenceNoStopsAtTheScriptingEnginesLicence()
        Dim host = InvoiceWithRows()
        ' Voucher 10 has a row whose IDSourceDoc is 1; there is no voucher 11.
        host.Sql("INSERT INTO GDocument (ID, RefType) VALUES (10, 'VDVoucher')",
                 "INSERT INTO VDVoucherRow (IDVDVoucher, IDSourceDoc) VALUES (10, 1)")
        Dim row = host.Server.NewObject("PDInvoiceRow")
        ' Nothing when no row is paid by voucher 11, or when OptionValue is empty.
        Assert.Null(row.Execute("GetStateReferenceNo", host.Params(11, "OptionValue=DocOB.Name")))
        Assert.Null(row.Execute("GetStateReferenceNo", host.Params(10)))
        ' With both, the engine refuses and its error reaches the host.
        Dim refused = Assert.ThrowsAny(Of Exception)(Function() row.Execute("GetStateReferenceNo", host.Params(10, "OptionValue=DocOB.Name")))
        Assert.Contains("not licensed", refused.Message)
    End Sub

    <Fact>
    Public Sub MoveRowAndTheRecordAttributesMoveTheRecord()
        Dim host = InvoiceWithRows()
        Dim invoiceRows = Rows(host)
        ' OB and Direction are the two values MoveRecord reads from the params.
        Dim params = host.Params(0)
        SAFServFunctions.ParamsValue(params, "OB") = invoiceRows
        SAFServFunctions.ParamsValue(params, "Direction") = ISAFObjectAttributeEnum.SAFNextRecord
        Assert.Equal(Of Object)(True, invoiceRows.Execute("MoveRow", params))
        Assert.Equal(Of Object)("B", invoiceRows.Field("Name"))
        ' Reading SAFNextRecord moves the record again, from B to C, and yields True.
        Assert.Equal(Of Object)(True, invoiceRows.Attributes(ISAFObjectAttributeEnum.SAFNextRecord))
        Assert.Equal(Of Object)("C", invoiceRows.Field("Name"))
        ' A third move goes past C, so the read yields False.
        Assert.Equal(Of Object)(False, invoiceRows.Attributes(ISAFObjectAttributeEnum.SAFNextRecord))
        ' From C, reading SAFPreviousRecord steps back to B.
        invoiceRows.LastRec()
        Assert.Equal(Of Object)(True, invoiceRows.Attributes(ISAFObjectAttributeEnum.SAFPreviousRecord))
        Assert.Equal(Of Object)("B", invoiceRows.Field("Name"))
    End Sub

    <Fact>
    Public Sub AttributesTellIndexesLinksAndFieldCount()
        Dim row = New TestHost().Server.NewObject("PDInvoiceRow")
        ' Nothing is loaded here; the index params name the clustered field under Clustered and
        ' list each other index's fields as Field_n children.
        Dim indexes As ISAFParams = row.Attributes(ISAFObjectAttributeEnum.SAFClusteredQueryParams)
        Assert.Equal(Of Object)("IDDoc", SAFServFunctions.ParamsValue(indexes, "Clustered"))
        Assert.Equal(Of Object)("IDDRStore", SAFServFunctions.ParamsValue(indexes, "I_PDInvoiceRow_IDFirst_IDDRStore", "Field_2"))
        ' One array row per link: linked object, linking field, then a flag.
        Dim links As Object(,) = row.Attributes(ISAFObjectAttributeEnum.SAFDistrEquivLinks)
        Assert.Equal({CObj("VDVoucherRow"), "IDPDINVOICEROW", True}, {links(0, 0), links(0, 1), links(0, 2)})
        Assert.Equal(Of Object)(59, row.Attributes(ISAFObjectAttributeEnum.SAFFieldCount))
        Assert.Equal(Of Object)(True, row.Attributes(ISAFObjectAttributeEnum.SAFUpdateable))
        Assert.Equal(Of Object)(True, row.Attributes(ISAFObjectAttributeEnum.SAFOption))
        ' SAFEOF reads False although this object was never initialised or moved.
        Assert.Equal(Of Object)(False, row.Attributes(ISAFObjectAttributeEnum.SAFEOF))
    End Sub

    <Fact>
    Public Sub DottedFieldSetReachesTheLinkedObject()
        Dim host = InvoiceWithRows()
        Dim row = host.Open("PDInvoiceRow", 1)
        ' The dotted name is set through the GRArticle link on the linked object, and the same
        ' dotted read returns the new value.
        row.Field("GRArticle.ArticleType") = "X"
        Assert.Equal(Of Object)("X", row.Field("GRArticle.ArticleType"))
        Assert.Equal(Of Object)(True, row.Attributes(ISAFObjectAttributeEnum.SAFPropertyBagRef))
    End Sub

End Class
