' Implements the business object for the PDInvoice document as a COM-visible wrapper around an
' inner generic ISAFObject (mData), which holds the records and receives nearly every interface
' call unchanged. Assigning SAFConnect creates mData and builds its field list through InitFields,
' so that assignment must come before any other member is used. Update, IsValid and Delete add the
' invoice rules: certified documents stay locked, the partner cannot change while a balance
' document uses the invoice, bank account changes move to linked voucher rows, and linked payments
' are detached on a partner change or delete. Execute routes named actions to AfterUpdate,
' GetBalance, ChangeDealState, UpdateTableStruc and several document-creation helpers, and passes
' any other name to mData. The WasCertified flag set by Update and the mErrorDescription text are
' the only state this class keeps beyond the connection, mData and the parent.
Option Compare Text
Option Explicit On

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' ClassInterface None together with ComDefaultInterface means COM clients see the object only
''' through ISAFObject, and the ProgId is the name under which COM callers create it, so renaming it
''' breaks every caller that creates the object by name.
''' </summary>
<ComDefaultInterface(GetType(ISAFObject)), ClassInterface(ClassInterfaceType.None), ComVisible(True), ProgId("PDInvoice_NET.PDInvoice")>
Public Class PDInvoice
    Implements ISAFObject

    'Members
    Private mSAFConnect As ISAFConnect 'Connection Object
    ''' <summary>
    ''' Inner generic object that stores the fields and current record; it stays Nothing until
    ''' SAFConnect is assigned, and every forwarding member below would fail on a Nothing reference
    ''' before that.
    ''' </summary>
    Private mData As ISAFObject
    ''' <summary>
    ''' Set and returned only through the Parent property; no other member of this class reads it.
    ''' </summary>
    Private mParent As ISAFObject
    ''' <summary>
    ''' Error text returned through Attributes(SAFErrorDescription) in place of mData's own; IsValid
    ''' and Update fill it, and it keeps its last value until one of them overwrites it.
    ''' </summary>
    Private mErrorDescription As String = ""
    ''' <summary>
    ''' Certification flag read from IsCertified at the start of each Update call; IsValid rejects
    ''' the record while it is True, so it reflects the state captured by the most recent Update.
    ''' </summary>
    Private WasCertified As Boolean
    '

    'Interface Specific Functions
    Private Sub OnInsert()

    End Sub

    ''' <summary>
    ''' Runs from Delete before mData.Delete; each failed check raises an error, and because Delete
    ''' has no handler at that point the error leaves Delete before anything is removed. The checks
    ''' run in order: certified flag, use on a VDBalanceDoc, then optional detachment of payment
    ''' rows.
    ''' </summary>
    Private Sub OnDelete()
        Dim cb As ISAFCallback
        Dim myObj As ISAFObject
        Dim myParams As ISAFParams
        Dim myRS As ISAFObject

        'check if cetified
        If CBool(mData.Field("ISCertified")) = True Then
            ' Err is cleared first so the raised error carries only the source and translated
            ' description set here and not leftovers from an earlier error.
            Err.Clear()
            Err.Source = "SAFServer"
            Err.Description = mSAFConnect.Parent.Translate("Err_DeleteCertifiedDoc", SAFLanguageEnum.SAFTwo, SAFLanguageEnum.SAFOne)
            ' The error number is the same value used for the balance-document check below, so
            ' callers cannot tell the two refusals apart by number, only by the translated
            ' description.
            Err.Raise(-2147220892)
        End If
        'check if connected to BalanceDoc
        myRS = mSAFConnect.Parent.InitObject("SELECT A.ID FROM VDVoucherRow A INNER JOIN GDocument B ON A.IDVDVoucher = B.ID WHERE B.DocName = 'VDBalanceDoc' AND A.IDSourceDoc = " & CStr(mData.Field("ID")))
        ' Any VDVoucherRow on a VDBalanceDoc whose IDSourceDoc points at this invoice blocks
        ' deletion; one row is enough, since only EOF is tested.
        If Not myRS.EOF Then
            myRS = Nothing
            Err.Clear()
            Err.Source = "SAFServer"
            Err.Description = mSAFConnect.Parent.Translate("Err_UsedOnVDBalanceDoc", SAFLanguageEnum.SAFTwo, SAFLanguageEnum.SAFOne)
            Err.Raise(-2147220892)
        End If
        ' Released before the payment check so the same variable can hold the next query's result.
        myRS = Nothing
        'check if connected with payment
        If Not mSAFConnect.Attributes(ISAFConnectAttributeEnum.SAFCallBack) Is Nothing Then
            cb = mSAFConnect.Attributes(ISAFConnectAttributeEnum.SAFCallBack)
            ' Lists every voucher row pointing at this invoice together with its voucher's
            ' DocName, so that the matching object type can be loaded later to recalculate that
            ' voucher.
            myRS = mSAFConnect.Parent.InitObject("SELECT R.ID, R.IDVDVoucher, V.DocName FROM VDVoucher V INNER JOIN VDVoucherRow R ON V.ID=R.IDVDVoucher WHERE R.IDSourceDoc=" & CStr(mData.Field("ID")))
            If Not myRS.EOF Then
                ' The user is asked once for all rows; any answer other than Yes leaves the rows
                ' linked, and OnDelete then returns normally so the invoice is still deleted.
                If cb.MsgBox(mSAFConnect.UserID, mSAFConnect.Parent.Translate("Mes_DisconnectPayment", SAFLanguageEnum.SAFTwo, SAFLanguageEnum.SAFOne), _
                                SAFMsgBoxStyle.SAFQuestionYesNo) = SAFMsgBoxResult.SAFResultYes Then
                    ' For each row, the row is first pointed back at its own voucher (IDSourceDoc
                    ' = IDVDVoucher), DocAmount is reset to Amount and all rate, approximation and
                    ' penalty columns are zeroed; the voucher DocState is then cleared and its
                    ' AfterUpdate rerun. The row update must come before AfterUpdate so the
                    ' recalculation no longer sees this invoice.
                    While Not myRS.EOF
                        'remove connection between PDInvoice and VDVoucherRow
                        mSAFConnect.ExecuteSQL("UPDATE VDVoucherRow SET IDSourceDoc=IDVDVoucher, DocAmount=Amount, RateDiffProfit=0, RatediffProfitRef=0, RateDiffLoss=0, RateDiffLossRef=0, ApproxDifference=0, ApproxDifferenceBase=0, ApproxDifferenceRef=0, PAmount=0, PAmountBase=0, PAmountRef=0, DocPenalty=0 WHERE ID=" & CStr(myRS.Field("ID")))
                        'recount of VDVoucher state
                        mSAFConnect.ExecuteSQL("UPDATE GDocument SET DocState=N'' WHERE ID=" & CStr(myRS.Field("IDVDVoucher")), SQLExecuteEnum.SQLForeignKyNoCheck)
                        'recount totalamount on VDVoucher
                        myObj = mSAFConnect.Parent.InitObject(CStr(myRS.Field("DocName")), "", "ID=" & CStr(myRS.Field("IDVDVoucher")), "", SAFRecordSetType.SAFLightReadOnly)
                        ' Each iteration builds a fresh params set whose DocObj is the voucher
                        ' loaded light read-only by its ID, and the voucher's own type (from
                        ' DocName) decides which AfterUpdate runs.
                        myParams = mSAFConnect.Parent.newISAFParams()
                        SAFServFunctions.ParamsValue(myParams, "DocObj") = myObj
                        myObj.Execute("AfterUpdate", myParams)
                        myParams = Nothing
                        myObj = Nothing
                        ' Advancing at the end of the loop body is the only thing that ends the
                        ' loop, so any early exit added inside would need its own NextRec or the
                        ' loop would repeat the same row.
                        myRS.NextRec()
                    End While
                End If
            End If
            ' Reached whether or not rows were found or the user agreed, so the record set is
            ' released on every path inside the callback branch.
            myRS = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Called by AddNew right after mData.AddNew; the REFTYPE value is what ChangeDealState falls
    ''' back to for user-option lookups while DocName is still blank.
    ''' </summary>
    Private Sub OnAddNew()
        mData.Field("REFTYPE") = "PDInvoice"
    End Sub

    'Interface ISAFObject
    Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            ' The inner object's own validation runs first, and its error text is copied so
            ' callers reading SAFErrorDescription from this wrapper still see it.
            If mData.IsValid = False Then
                mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)
                Return False
            End If
            ' With no current record there is nothing to check, so the object counts as valid; the
            ' invoice-specific checks below only apply to a positioned record.
            If mData.EOF Then
                Return True
            End If

            ' A record whose IsCertified was True at the start of the last Update is rejected
            ' whatever else changed, so certified invoices cannot be saved again through this
            ' object.
            If WasCertified Then
                mErrorDescription = mSAFConnect.Parent.Translate("Err_ChangeCertifiedDoc", SAFLanguageEnum.SAFTwo, SAFLanguageEnum.SAFOne)
                Return False
            End If

            ' IDPartner must be non-zero; CInt converts the field, so a missing partner stored as
            ' 0 fails here with the translated partner message.
            If CInt(mData.Field("IDPartner")) = 0 Then
                mErrorDescription = mSAFConnect.Parent.Translate("Err_PartnerIDNeeded", SAFLanguageEnum.SAFTwo, SAFLanguageEnum.SAFOne)
                Return False
            End If

            ' Both sides of And are always evaluated. CInt rounds the tax amount first, so a
            ' TaxAmount of 0.4 becomes 0 and passes without a tax ID, while 12.5 with IDGRTax 0
            ' fails with the tax message.
            If (CInt(mData.Field("TaxAmount")) <> 0) And (CInt(mData.Field("IDGRTax")) = 0) Then
                mErrorDescription = mSAFConnect.Parent.Translate("Err_TaxAmountWithoutTaxID", SAFLanguageEnum.SAFTwo, SAFLanguageEnum.SAFOne)
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Saves the invoice in stages: capture insert and certification state, run GDocument
    ''' DocUpdate, read the stored partner, refuse a partner change blocked by a balance document,
    ''' collect voucher rows whose bank account must follow, save, move those rows, and finally
    ''' detach payments when the partner changed. Every refusal cancels pending edits and leaves
    ''' edit mode before returning False.
    ''' </summary>
    Private Function ISAFObject_Update() As Boolean Implements ISAFObject.Update
        Dim myObj As ISAFObject
        Dim myParams As ISAFParams
        Dim IsInsert As Boolean
        Dim mSQL As String
        Dim OldPartnerID As Integer

        With mData
            ' Read before any save, because after mData.Update the record is no longer an insert
            ' and the partner-change logic below depends on this value.
            IsInsert = .Attributes(ISAFObjectAttributeEnum.SAFIsInsert)
            ' Captured from the edited record before saving; IsValid reads this flag, so a
            ' certified invoice is rejected on the save that follows.
            WasCertified = .Field("IsCertified")
            ' On insert an empty PartnerName is replaced by a single space, so a new invoice never
            ' stores an empty partner name.
            If IsInsert AndAlso CStr(.Field("PartnerName")) = "" Then .Field("PartnerName") = " "
        End With

        ' The shared GDocument DocUpdate runs against mData through the DocObj parameter before
        ' any invoice-specific step; if it returns False the edits are cancelled, edit mode is
        ' switched off and Update returns False without setting mErrorDescription here.
        myObj = mSAFConnect.Parent.NewObject("GDocument")
        myParams = mSAFConnect.Parent.newISAFParams()
        SAFServFunctions.ParamsValue(myParams, "DocObj") = mData
        If Not CBool(myObj.Execute("DocUpdate", myParams)) Then
            ISAFObject_CancelUpdate()
            mData.Attributes(ISAFObjectAttributeEnum.SAFEditMode) = False
            Return False
        End If
        myParams = Nothing
        myObj = Nothing

        ' The old partner comes from the database, because mData already holds the edited one. On
        ' insert it stays 0.
        If Not IsInsert Then
            ' The stored partner is read directly from GDocument by ID; if the row is missing the
            ' old partner stays 0, which then compares as a change against any non-zero new
            ' partner.
            myObj = mSAFConnect.Parent.InitObject("SELECT IDBRAccount, IDPartner FROM GDocument WHERE ID=" & CStr(mData.Field("ID")))
            If Not myObj.EOF Then
                OldPartnerID = CInt(myObj.Field("IDPartner"))
            End If
            myObj = Nothing
        End If

        ' The partner may not change while a VDBalanceDoc of the old partner uses this invoice.
        ' The edit is cancelled and the message becomes the error description. On insert
        ' OldPartnerID is 0, so only balance docs with partner 0 could match.
        If OldPartnerID <> CInt(mData.Field("IDPartner")) Then
            ' Only balance documents of the old partner are checked, so a balance document of the
            ' new partner does not block the change.
            myObj = mSAFConnect.Parent.InitObject("SELECT A.ID FROM VDVoucherRow A INNER JOIN GDocument B ON A.IDVDVoucher = B.ID WHERE B.DocName = 'VDBalanceDoc' AND A.IDSourceDoc = " & CStr(mData.Field("ID")) & " AND B.IDPartner = " & OldPartnerID)
            If Not myObj.EOF Then
                ' Cancelling restores the record to its stored values, so the rejected partner
                ' does not remain in mData after the error is returned.
                ISAFObject_CancelUpdate()
                mData.Attributes(ISAFObjectAttributeEnum.SAFEditMode) = False
                mErrorDescription = mSAFConnect.Parent.Translate("Err_UsedOnVDBalanceDoc", SAFLanguageEnum.SAFTwo, SAFLanguageEnum.SAFOne)
                Return False
            End If
            myObj = Nothing
        End If

        ' A blank DocGUID gets a new GUID before saving, so every saved invoice carries a GUID.
        If CStr(mData.Field("DocGUID")) = "" Then mData.Field("DocGUID") = System.Guid.NewGuid().ToString()
        ' Must run before mData.Update: D reads the still-stored bank account, which is compared
        ' with the new one in mData. Rows of uncertified vouchers that share the stored account
        ' (null matching null) are selected only when the account really changes. Example: stored
        ' 5, new 7, row 5 gives isnull(5,0)<>7, so the row is selected; stored null and new 0
        ' gives 0<>0, so nothing is selected.
        myObj = mSAFConnect.Parent.InitObject("select R.IDVDVoucher, R.ID, V.BookState" & vbCrLf &
        "from GDocument D with (nolock) inner join VDVoucherRow R with (nolock) on D.ID=R.IDSourceDoc" & vbCrLf &
        vbTab & "inner join GDocument V with (nolock) on V.ID=R.IDVDVoucher" & vbCrLf &
        "where D.ID=" & CStr(mData.Field("ID")) & vbCrLf &
        vbTab & "and V.IsCertified=0" & vbCrLf &
        vbTab & "and (D.IDBRAccount=R.IDBRAccount or (D.IDBRAccount is null and R.IDBRAccount is null))" & vbCrLf &
        vbTab & "and isnull(D.IDBRAccount,0)<>" & CStr(mData.Field("IDBRAccount")))

        'update
        ISAFObject_Update = mData.Update()

        ' The rows are moved only when the invoice was saved.
        While ISAFObject_Update AndAlso Not myObj.EOF
            'update account on bank in/outo going
            mSAFConnect.ExecuteSQL("update VDVoucherRow set IDBRAccount=" & If(CLng(mData.Field("IDBRAccount")) = 0, "NULL", CStr(mData.Field("IDBRAccount"))) & " where ID=" & CStr(myObj.Field("ID")), SQLExecuteEnum.SQLForeignKey)
            ' For each selected row the account has just been set to the new one (NULL when the
            ' field is 0); a voucher whose BookState was OK becomes SE, any other becomes N. SE
            ' vouchers are the ones AfterUpdate later passes to GDocument_EnterDocuments.
            If CStr(myObj.Field("BookState")) = "OK" Then
                mSAFConnect.ExecuteSQL("update GDocument set BookState=N'SE' where ID=" & CStr(myObj.Field("IDVDVoucher")), SQLExecuteEnum.SQLForeignKey)
            Else
                mSAFConnect.ExecuteSQL("update GDocument set BookState=N'N' where ID=" & CStr(myObj.Field("IDVDVoucher")), SQLExecuteEnum.SQLForeignKey)
            End If
            ' The voucher's BBooking rows are deleted because they were built with the old
            ' account; rebooking happens only through the SE handling in AfterUpdate.
            mSAFConnect.ExecuteSQL("delete from BBooking where IDDoc=" & CStr(myObj.Field("IDVDVoucher")), SQLExecuteEnum.SQLForeignKyNoCheck)
            ' The loop condition also tests the save result, so when mData.Update failed not a
            ' single row is touched.
            myObj.NextRec()
        End While
        ' The record set is released whether or not any row was moved.
        myObj = Nothing

        'change partner
        If ISAFObject_Update And mData.IsValid And Not IsInsert AndAlso OldPartnerID <> CInt(mData.Field("IDPartner")) Then
            ' The invoice's DocState is cleared and saved a second time; the result of this second
            ' Update is not part of the returned value, which stays that of the first save.
            mData.Field("DocState") = ""
            mData.Update()

            ' Marks each voucher that has a row pointing at this invoice as changed with an empty
            ' DocState; it must run before the next statement, which unlinks those rows, or this
            ' join would find no vouchers.
            mSQL = "UPDATE D SET DocState=N'', IsChanged=1 " & _
                    "FROM GDocument D, VDVoucherRow R " & _
                    "WHERE D.ID=R.IDVDVoucher AND R.IDSourceDoc=" & CStr(mData.Field("ID"))
            mSAFConnect.ExecuteSQL(mSQL, SQLExecuteEnum.SQLForeignKey)

            ' Points each such row back at its own voucher and zeroes its payment, rate and
            ' approximation differences and penalty, with DocAmount reset to the row Amount, so
            ' the payments no longer count against this invoice.
            mSQL = "UPDATE R SET IDSourceDoc=D.ID " & _
                        ", PAmount=0, RateDiffProfit=0, RateDiffLoss=0, ApproxDifference=0, DocPenalty=0, DocAmount=R.Amount " & _
                        ", PAmountBase=0, ApproxDifferenceBase=0 " & _
                        ", PAmountRef=0, RateDiffProfitRef=0, RateDiffLossRef=0, ApproxDifferenceRef=0 " & _
                    "FROM GDocument D, VDVoucherRow R " & _
                    "WHERE D.ID=R.IDVDVoucher AND R.IDSourceDoc=" & CStr(mData.Field("ID"))
            mSAFConnect.ExecuteSQL(mSQL, SQLExecuteEnum.SQLForeignKey)
        End If
    End Function

    ''' <summary>
    ''' Deletes the invoice after the checks in OnDelete and then clears references from other
    ''' tables. An error raised in OnDelete ends this function before mData.Delete runs.
    ''' </summary>
    Private Function ISAFObject_Delete() As Boolean Implements ISAFObject.Delete
        Dim IDInvoice As Integer
        ' The ID is read before OnDelete and the delete so the cleanup statements still have it
        ' after the record is gone.
        IDInvoice = mData.Field("ID")

        'on delete
        OnDelete()

        'delete
        ISAFObject_Delete = mData.Delete
        ' When the inner delete fails, the PDReceiptD and CADocument links are left untouched.
        If Not ISAFObject_Delete Then Exit Function

        ' From here errors are ignored. Links from PDReceiptD and CADocument to the deleted ID
        ' are cleared.
        On Error Resume Next
        mSAFConnect.ExecuteSQL("UPDATE PDReceiptD SET IDPDInvoice=NULL WHERE IDPDInvoice=" & CStr(IDInvoice))
        mSAFConnect.ExecuteSQL("UPDATE CADocument SET IDPDInvoice=NULL WHERE IDPDInvoice=" & CStr(IDInvoice))
    End Function

    ''' <summary>
    ''' Post-save processing driven by Params: keeps the PDOrder relation, ensures DocObj, runs
    ''' GDocument AfterUpdate, handles a linked PDReceiptD, checks the balance of finished invoices,
    ''' may join a newly created invoice to a matching voucher, and finally re-enters vouchers
    ''' marked SE. Fields of the related order and partner come from mData's current record, while
    ''' IDDoc comes from the params.
    ''' </summary>
    Public Function AfterUpdate(ByRef Params As ISAFParams)
        Dim mCB As ISAFCallback = Nothing
        Dim myDoc As ISAFObject
        Dim myDocObj As ISAFObject
        Dim IDDoc As Integer

        ' DocObj is optional: error handling is suspended only for this read, so a missing key
        ' leaves myDoc as Nothing instead of stopping the method.
        On Error Resume Next
        myDoc = SAFServFunctions.ParamsValue(Params, "DocObj")
        On Error GoTo 0

        If Params.Exists("CallBack") Then
            mCB = SAFServFunctions.ParamsValue(Params, "CallBack")
        End If

        ' The first entry of the ID list identifies the invoice; every query below uses this
        ' value, not mData's ID field.
        IDDoc = SAFServFunctions.ParamsValue(Params, "ID", "1")

        'Connection to PDOrder
        If CInt(mData.Field("IDPDOrder")) = 0 Then
        Else
            ' When mData has an order, PDOrder-to-PDInvoice relations of this invoice that point
            ' at any other order are deleted first, so only the current order can remain directly
            ' related.
            mSAFConnect.ExecuteSQL("DELETE FROM GDocRel WHERE PrevDocName=N'PDOrder' AND NextDocName=N'PDInvoice' AND IDNextDoc=" & CStr(IDDoc) & " AND IDPrevDoc<>" & CStr(mData.Field("IDPDOrder")))

            Dim rsDocRel As ISAFObject
            ' Counts relations reaching this invoice from the order directly or through one
            ' intermediate document. Example: order 10, receipt 20, invoice 30 with rows 10→20 and
            ' 20→30; for REL 20→30 a row X 10→20 exists, so the count is 1 and no direct relation
            ' is added.
            rsDocRel = mSAFConnect.Parent.InitObject("SELECT COUNT(REL.ID) AS C " & _
                                                         "FROM GDocRel REL " & _
                                                         "WHERE REL.IDNextDoc=" & CStr(IDDoc) & " AND " & _
                                                         "(REL.IDPrevDoc=" & CStr(mData.Field("IDPDOrder")) & " OR " & _
                                                         "EXISTS (SELECT * FROM GDocRel X WHERE X.IDNextDoc=REL.IDPrevDoc AND X.IDPrevDoc=" & CStr(mData.Field("IDPDOrder")) & "))", _
                                                     , , , SAFRecordSetType.SAFLightReadOnly)

            If CInt(rsDocRel.Field("C")) = 0 Then
                ' Inserted only when no direct or one-step path exists, with SessionID 0 and fixed
                ' document names.
                mSAFConnect.ExecuteSQL("INSERT INTO GDocRel (SessionID, PrevDocName, NextDocName, IDPrevDoc, IDNextDoc) VALUES (0, 'PDOrder', 'PDInvoice', " & CStr(mData.Field("IDPDOrder")) & ", " & CStr(IDDoc) & ")")
            End If
            rsDocRel = Nothing
        End If

        'Connection to PDReceiptD
        'if myReceiptD is nothing then it was not called from PDReceiptD (in GDocument:DocUpdate there is no doc param)
        'if PDInvoice is created from GR then from combobox is selected PD Invoice in object PDReceiptD than is called PDInvoice:AfterUpdate

        If myDoc Is Nothing Then
            ' When the caller gave no DocObj, the invoice is loaded by the first ID, light
            ' read-only, and stored in Params, so GDocument AfterUpdate and the DocState check
            ' below always find a DocObj.
            SAFServFunctions.ParamsValue(Params, "DocObj") = mSAFConnect.Parent.InitObject(ISAFObject_SAFType, , "ID=" & CStr(SAFServFunctions.ParamsValue(Params, "ID", "1")), , SAFRecordSetType.SAFLightReadOnly)
        End If

        ' myDoc now holds a GDocument object; it is reused below for SetStateToEmpty and
        ' SetStateToFinished, so any change here affects those calls too.
        myDoc = mSAFConnect.Parent.NewObject("GDocument")

        ' The shared GDocument AfterUpdate receives the same Params, including any DocObj set just
        ' above.
        myDoc.Execute("AfterUpdate", Params)

        ' Receipt handling is skipped when any of IsCreated, CreatedByPDInvoice or CreatePDInvoice
        ' is set, and it also needs a callback, since every branch may show a message.
        If Not (CBool(SAFServFunctions.ParamsValue(Params, "IsCreated")) Or CBool(SAFServFunctions.ParamsValue(Params, "CreatedByPDInvoice")) Or CBool(SAFServFunctions.ParamsValue(Params, "CreatePDInvoice"))) Then
            If Not mCB Is Nothing Then
                Dim rsDoc As ISAFObject
                ' Only the first PDReceiptD pointing at this invoice is considered, even if
                ' several exist.
                rsDoc = mSAFConnect.Parent.InitObject("SELECT TOP 1 ID, IDGRCompany, IDPartner, IsCertified FROM PDReceiptD WHERE IDPDInvoice = " & CStr(IDDoc))
                If Not rsDoc.EOF Then
                    ' A certified receipt is never recreated; the user only sees a message and the
                    ' links are kept.
                    If CBool(rsDoc.Field("ISCertified")) = True Then
                        mCB.MsgBox(mSAFConnect.UserID, mSAFConnect.Parent.Translate("Mes_NoRecreate_IsCertified", SAFLanguageEnum.SAFTwo, SAFLanguageEnum.SAFOne), CType(0, SAFMsgBoxStyle), "")
                    ElseIf (CStr(mSAFConnect.GetUserOption(mSAFConnect.UserID, "PDInvoice", "AskDocRel", "")) = "") Then
                        ' When the answer equals result value 7 the receipt is not recreated and
                        ' only the partner check runs; any other answer recreates it through
                        ' CreateReceiptD.
                        If (mCB.MsgBox(mSAFConnect.UserID, mSAFConnect.Parent.Translate("Mes_RecreateSDConsignmD", SAFLanguageEnum.SAFTwo, SAFLanguageEnum.SAFOne), _
                                         CType(260, SAFMsgBoxStyle)) = CType(7, SAFMsgBoxResult)) Then
                            ' When invoice and receipt partners differ, the user is told, the
                            ' receipt's IDPDInvoice is cleared in L_PDReceiptD and the
                            ' PDReceiptD-to-PDInvoice relations of this invoice are deleted.
                            If CInt(mData.Field("IDPartner")) <> CInt(rsDoc.Field("IDPartner")) Then
                                mCB.MsgBox(mSAFConnect.UserID, mSAFConnect.Parent.Translate("Mes_GRCompanyMismatch", SAFLanguageEnum.SAFTwo, SAFLanguageEnum.SAFOne), CType(0, SAFMsgBoxStyle), "")
                                mSAFConnect.ExecuteSQL("UPDATE L_PDReceiptD  SET IDPDInvoice = Null WHERE IDPDInvoice = " & CStr(IDDoc))
                                mSAFConnect.ExecuteSQL("DELETE FROM GDocRel WHERE PrevDocName = 'PDReceiptD' AND NextDocName = 'PDInvoice' AND IDNextDoc = " & CStr(IDDoc))
                            End If
                        Else
                            ' NoUI is written into the shared Params before CreateReceiptD, so the
                            ' creation runs without dialogs and the flag stays in Params for later
                            ' steps.
                            SAFServFunctions.ParamsValue(Params, "NoUI") = True
                            CreateReceiptD(Params)
                        End If
                    ElseIf (CStr(mSAFConnect.GetUserOption(mSAFConnect.UserID, "PDInvoice", "AskDocRel", "")) = "AlwaysNo") Then
                        ' Same partner check as in the asking branch, applied without asking
                        ' first.
                        If CInt(mData.Field("IDPartner")) <> CInt(rsDoc.Field("IDPartner")) Then
                            mCB.MsgBox(mSAFConnect.UserID, mSAFConnect.Parent.Translate("Mes_GRCompanyMismatch", SAFLanguageEnum.SAFTwo, SAFLanguageEnum.SAFOne), CType(0, SAFMsgBoxStyle), "")
                            mSAFConnect.ExecuteSQL("UPDATE L_PDReceiptD  SET IDPDInvoice = Null WHERE IDPDInvoice = " & CStr(IDDoc))
                            mSAFConnect.ExecuteSQL("DELETE FROM GDocRel WHERE PrevDocName = 'PDReceiptD' AND NextDocName = 'PDInvoice' AND IDNextDoc = " & CStr(IDDoc))
                        End If
                    Else
                        ' Any other AskDocRel value recreates the receipt directly, again with
                        ' NoUI set in Params.
                        SAFServFunctions.ParamsValue(Params, "NoUI") = True
                        CreateReceiptD(Params)
                    End If
                End If
                rsDoc = Nothing
            End If
        End If

        ' DocObj is reread here because it may have been filled at the ensure step above; it is
        ' the caller's object when one was passed, otherwise the freshly loaded invoice.
        myDocObj = SAFServFunctions.ParamsValue(Params, "DocObj")
        If CStr(myDocObj.Field("DocState")) = "F" Then 'finished state
            ' The CheckPenalty user option decides whether GetBalance adds penalties; it is stored
            ' in Params because GetBalance reads it from there.
            SAFServFunctions.ParamsValue(Params, "ComputePenalty") = CBool(mSAFConnect.GetUserOption(mSAFConnect.UserID, "VDVoucher", "CheckPenalty", False))
            ' A finished invoice that GetBalance does not report as settled is moved back to an
            ' empty state; a failed GetBalance returns Nothing, which CBool turns into False and
            ' so also resets the state.
            If Not CBool(GetBalance(Params)) Then
                myDoc.Execute("SetStateToEmpty", Params)
            End If
        End If

        ' Joining applies only to invoices created in this call when the JoinCreatedInvoice option
        ' is on and ReferenceNo is not blank. All three conditions use And, so the option is read
        ' even when IsCreated is False.
        If CBool(SAFServFunctions.ParamsValue(Params, "IsCreated")) And _
            CBool(mSAFConnect.GetUserOption(mSAFConnect.UserID, "VDVoucher", "JoinCreatedInvoice", 0)) And _
             CStr(mData.Field("ReferenceNo")) <> "" Then
            Dim rsVD As ISAFObject
            ' Finds one unfinished voucher still linked to itself, with the same ReferenceNo,
            ' whose row and total base amounts both equal the invoice TotalAmountBase, and whose
            ' ID no row of another voucher uses. Apostrophes in ReferenceNo are doubled to keep
            ' the literal intact.
            rsVD = mSAFConnect.Parent.InitObject("SELECT TOP 1 R.ID" & vbCrLf & _
                                                 "FROM VDVoucher V INNER JOIN VDVoucherRow R ON V.ID=R.IDVDVoucher" & vbCrLf & _
                                                 "WHERE V.ID=R.IDSourceDoc AND V.DocState<>'F' AND V.ReferenceNo=N'" & Replace(CStr(mData.Field("ReferenceNo")), "'", "''") & _
                                                 "' AND R.AmountBase=" & SAFServFunctions.SQLDouble(mData.Field("TotalAmountBase")) & _
                                                 " AND V.TotalAmountBase=" & SAFServFunctions.SQLDouble(mData.Field("TotalAmountBase")) & vbCrLf & _
                                                 " and not exists (select * from VDVoucherRow X where V.ID=X.IDSourceDoc and V.ID<>X.IDVDVoucher)", _
                                                 , , , CType(9, SAFRecordSetType))
            If Not rsVD.EOF Then
                ' The matching row is relinked to this invoice; only when CheckPenalty is off is
                ' the invoice set to finished here, otherwise the state is left to the balance
                ' check.
                mSAFConnect.ExecuteSQL("UPDATE VDVoucherRow SET IDSourceDoc=" & CStr(IDDoc) & " WHERE ID=" & CStr(rsVD.Field("ID")), SQLExecuteEnum.SQLForeignKyNoCheck)
                If CBool(mSAFConnect.GetUserOption(mSAFConnect.UserID, "VDVoucher", "CheckPenalty", False)) = False Then
                    myDoc.Execute("SetStateToFinished", Params)
                End If
            End If
            rsVD = Nothing
        End If

        Dim rsVoucher As ISAFObject
        Dim myParams As ISAFParams
        ' Vouchers marked SE by Update (bank account moved) and linked to this invoice are
        ' collected here for re-entry.
        rsVoucher = mSAFConnect.Parent.InitObject("select V.ID" & vbCrLf & _
                                                        "from VDVoucherRow R with (nolock)" & vbCrLf & _
                                                        vbTab & "inner join GDocument V with (nolock) on V.ID=R.IDVDVoucher" & vbCrLf & _
                                                        "where R.IDSourceDoc=" & CStr(IDDoc) & " and V.BookState=N'SE'")
        While Not rsVoucher.EOF
            myParams = mSAFConnect.Parent.newISAFParams()
            SAFServFunctions.ParamsValue(myParams, "Name") = "GDocument_EnterDocuments"
            ' Four positional stored procedure parameters are built for GDocument_EnterDocuments:
            ' the voucher ID, an empty string, the current user ID and a fourth with no value; the
            ' procedure runs once per voucher.
            SAFServFunctions.AddSPParams(myParams, 1, 3, 1, CInt(rsVoucher.Field("ID")), 0)
            SAFServFunctions.AddSPParams(myParams, 2, 202, 1, "", 5)
            SAFServFunctions.AddSPParams(myParams, 3, 3, 1, mSAFConnect.UserID, 0)
            SAFServFunctions.AddSPParams(myParams, 4, 3, 2, Nothing, 0)
            mSAFConnect.Execute("ExecuteSP", myParams)
            myParams = Nothing
            ' NextRec is the only step that ends this loop, so it must stay at the end of the
            ' body.
            rsVoucher.NextRec()
        End While
        rsVoucher = Nothing

        myDoc = Nothing
    End Function

    ''' <summary>
    ''' Creates a bank outgo voucher through VDVoucher CreateVoucher with the caller's Params;
    ''' VTypeName is written into that same params set, and the function always returns Nothing,
    ''' discarding CreateVoucher's result.
    ''' </summary>
    Function CreateBankOutgo(ByRef Params As ISAFParams)
        CreateBankOutgo = Nothing

        Dim myDoc As ISAFObject
        myDoc = mSAFConnect.Parent.NewObject("VDVoucher")
        SAFServFunctions.ParamsValue(Params, "VTypeName") = "VDBankOut"
        myDoc.Execute("CreateVoucher", Params)
        myDoc = Nothing
    End Function

    ''' <summary>
    ''' Identical to CreateBankOutgo except that VTypeName is VDCashOut; it also always returns
    ''' Nothing.
    ''' </summary>
    Function CreateCashOutgo(ByRef Params As ISAFParams)
        CreateCashOutgo = Nothing

        Dim myDoc As ISAFObject
        myDoc = mSAFConnect.Parent.NewObject("VDVoucher")
        SAFServFunctions.ParamsValue(Params, "VTypeName") = "VDCashOut"
        myDoc.Execute("CreateVoucher", Params)
        myDoc = Nothing
    End Function

    ''' <summary>
    ''' Asks GDocument CreateDocument to build a PDReceiptD from this invoice; AfterUpdate calls it
    ''' with NoUI already set, and SourceDoc and TargetDoc stay in the caller's Params afterwards.
    ''' </summary>
    Function CreateReceiptD(ByRef Params As ISAFParams)
        CreateReceiptD = Nothing

        Dim myDoc As ISAFObject
        myDoc = mSAFConnect.Parent.NewObject("GDocument")
        SAFServFunctions.ParamsValue(Params, "SourceDoc") = "PDInvoice"
        SAFServFunctions.ParamsValue(Params, "TargetDoc") = "PDReceiptD"
        myDoc.Execute("CreateDocument", Params)
        myDoc = Nothing
    End Function

    ''' <summary>
    ''' Toggles DealState between P and empty for each document in the ID list, switching type and
    ''' series to the user's configured pair for the new state, saving and rerunning AfterUpdate.
    ''' Progress is reported through the callback, and ReturnID is set to the first ID.
    ''' </summary>
    Function ChangeDealState(ByRef Params As ISAFParams)
        Dim myDoc As ISAFObject
        Dim NextJump As Integer
        Dim oParams As ISAFParams
        Dim mIDDoc As Integer
        Dim RefTypeString As String
        Dim DocType As Integer
        Dim DocSeries As Integer
        Dim mCount As Integer
        Dim JumpBy As Integer
        Dim mCB As ISAFCallback = Nothing

        ' Any error jumps to LocalError, skipping the ReturnID assignment, the end notifications
        ' and the True result, so the function then returns Nothing.
        On Error GoTo LocalError
        If Params.Exists("CallBack") Then mCB = SAFServFunctions.ParamsValue(Params, "CallBack")

        ' Opens a progress sequence under identifier 1001 that the loop and the end of the method
        ' continue and close with the same identifier.
        If Not mCB Is Nothing Then mCB.Notify(1001, enuSAFNotifies.enuSAFStartProcess, , 11)

        ' With more than 10 IDs, JumpBy is a tenth of the count, rounded on assignment; with 10 or
        ' fewer it stays 0. Example: 25 IDs give 2.5, which rounds to 2, so notifications fire at
        ' records 1, 3, 5 and so on.
        If SAFServFunctions.ParamsCount(Params, "ID") > 10 Then
            JumpBy = SAFServFunctions.ParamsCount(Params, "ID") / 10
        End If

        For Each oParams In SAFServFunctions.ParamsObject(Params, "ID")
            mIDDoc = SAFServFunctions.ParamsValue(oParams, "")
            ' Nothing compared with an Integer is 0, so an entry with ID 0 is skipped, although it
            ' still counts toward progress.
            If mIDDoc <> Nothing Then
                myDoc = mSAFConnect.Parent.InitObject(ISAFObject_SAFType, , "ID=" & CStr(mIDDoc), , SAFRecordSetType.SAFLightReadOnly)
                If Not myDoc Is Nothing Then
                    With myDoc
                        If Not .EOF Then
                            ' User options are looked up under DocName, or under RefType when
                            ' DocName is blank, so a document without a DocName still finds its
                            ' settings.
                            If Trim(.Field("DocName")) = "" Then
                                'nie je ulozeny doklad nema definovany doctype
                                RefTypeString = .Field("RefType")
                            Else
                                'docname
                                RefTypeString = .Field("DocName")
                            End If
                            'check actual state
                            If CStr(.Field("DealState")) = "P" Then
                                'change state
                                DocType = mSAFConnect.GetUserOption(mSAFConnect.UserID, RefTypeString, "GRDocType", 0)
                                ' Leaving state P uses the GRDocType and GRDocSeries options;
                                ' entering P uses the variants ending in P; a missing option reads
                                ' as 0.
                                DocSeries = mSAFConnect.GetUserOption(mSAFConnect.UserID, RefTypeString, "GRDocSeries", 0)
                                .Field("DealState") = ""
                            Else
                                'change state
                                DocType = mSAFConnect.GetUserOption(mSAFConnect.UserID, RefTypeString, "GRDocTypeP", 0)
                                DocSeries = mSAFConnect.GetUserOption(mSAFConnect.UserID, RefTypeString, "GRDocSeriesP", 0)
                                .Field("DealState") = "P"
                            End If
                            ' Type and series must both be non-zero; otherwise the record is not
                            ' saved here and the DealState just assigned is not written by this
                            ' method.
                            If DocType <> 0 And DocSeries <> 0 Then
                                ' DocNo is reset to 0 and SourceDocNo cleared before the new type
                                ' and series are assigned, so the record is saved without its
                                ' previous numbers.
                                .Field("DocNo") = 0
                                .Field("SourceDocNo") = ""
                                .Field("IDGRDocType") = DocType
                                .Field("IDGRDocSeries") = DocSeries
                                .Update()
                                ' Passing Nothing as params with the record's ID makes this
                                ' class's Execute build a fresh params set holding only that ID
                                ' for AfterUpdate.
                                .Execute("AfterUpdate", Nothing, .Field("ID"))
                            End If
                        End If
                    End With
                End If
            End If


            mCount = mCount + 1
            ' NextJump starts at 0, so the first record always notifies; with JumpBy 0 every
            ' record notifies, since NextJump never grows.
            If mCount > NextJump Then
                If Not mCB Is Nothing Then mCB.Notify(1001, enuSAFNotifies.enuSAFProcess)
                NextJump = NextJump + JumpBy
            End If
        Next

        ' The first ID of the list is returned to the caller as ReturnID.
        SAFServFunctions.ParamsValue(Params, "ReturnID") = SAFServFunctions.ParamsValue(Params, "ID", "1")

        If Not mCB Is Nothing Then
            ' A final progress notification is sent before the end notification, so the progress
            ' count is completed even when the last step did not notify.
            mCB.Notify(1001, enuSAFNotifies.enuSAFProcess)
            mCB.Notify(1001, enuSAFNotifies.enuSAFEndProcess)
        End If

        ' True is set only after the loop and notifications complete; the error path never reaches
        ' this line.
        ChangeDealState = True

LocalError:
        ' Both normal completion and the error path fall through here, so the loaded record is
        ' always released.
        On Error Resume Next
        myDoc = Nothing
    End Function

    ''' <summary>
    ''' Computes what remains due on the invoice in document, base and reference currency: totals
    ''' minus payments from voucher rows whose voucher state is empty or F, in voucher date order,
    ''' optionally plus penalties. Returns True when settled and writes the DueAmount values into
    ''' Params when any remainder is non-zero.
    ''' </summary>
    Function GetBalance(ByRef Params As ISAFParams)
        Dim SetPenalty As Decimal
        Dim SetPenaltyBase As Decimal
        Dim SetPenaltyRef As Decimal
        Dim mDue As Decimal
        Dim mDueBase As Decimal
        Dim mDueRef As Decimal
        Dim myDoc As ISAFObject
        Dim myPay As ISAFObject
        Dim mDate As Date

        ' Any error jumps to Finish with the return value still unset, which callers such as
        ' AfterUpdate treat as not settled.
        On Error GoTo Finish
        ' A DocObj in Params is used as given; otherwise the invoice is loaded by the first ID,
        ' light read-only.
        If TypeOf SAFServFunctions.ParamsValue(Params, "DocObj") Is ISAFObject Then
            myDoc = SAFServFunctions.ParamsValue(Params, "DocObj")
        Else
            myDoc = mSAFConnect.Parent.InitObject(ISAFObject_SAFType, , "ID=" & CStr(SAFServFunctions.ParamsValue(Params, "ID", "1")), , SAFRecordSetType.SAFLightReadOnly)
        End If

        With myDoc
            mDue = .Field("TotalAmount")
            mDueBase = .Field("TotalAmountBase")
            mDueRef = .Field("TotalAmountRef")

            ' The base and reference payment amounts include approximation and rate differences
            ' with a sign that depends on IsOutgo. Example: AmountBase 100, profit 3, loss 1 gives
            ' 102 when IsOutgo is 1 and 98 otherwise. The Amount column is DocAmount.
            myPay = mSAFConnect.Parent.InitObject("SELECT V.DocDate AS DocDate, R.DocAmount AS Amount, (R.AmountBase+R.ApproxDifferenceBase+(case when R.IsOutgo=1 then (R.RateDiffProfit-R.RateDiffLoss) else (R.RateDiffLoss-R.RateDiffProfit) end)) AS AmountBase, " & _
                                                    "(R.AmountRef+R.ApproxDifferenceRef+(case when R.IsOutgo=1 then (R.RateDiffProfitRef-R.RateDiffLossRef) else (R.RateDiffLossRef-R.RateDiffProfitRef) end)) AS AmountRef, " & _
                                                    "R.DocPenalty, R.PAmount, R.PAmountBase, R.PAmountRef " & _
                                                    "FROM VDVoucherRow R, VDVoucher V " & _
                                                    "WHERE R.IDSourceDoc=" & CStr(.Field("ID")) & " AND V.ID=R.IDVDVoucher AND V.DocState IN('','F') ORDER BY V.DocDate", , , , SAFRecordSetType.SAFLightReadOnly)

            ' If any of the three totals is negative, all payments are simply subtracted and no
            ' penalty is computed at all.
            If mDue < 0 Or mDueBase < 0 Or mDueRef < 0 Then
                While Not myPay.EOF
                    mDue = mDue - CDec(myPay.Field("Amount"))
                    mDueBase = mDueBase - CDec(myPay.Field("AmountBase"))
                    mDueRef = mDueRef - CDec(myPay.Field("AmountRef"))
                    myPay.NextRec()
                End While
            ElseIf myPay.EOF Then
                If CBool(SAFServFunctions.ParamsValue(Params, "ComputePenalty")) = True Then
                    SetPenalty = SAFServFunctions.ComputePenalty(mDue, Today, .Field("PromptDate"), .Field("PenaltyPercent"), 0, Nothing)
                    SetPenaltyBase = SAFServFunctions.ComputePenalty(mDueBase, Today, .Field("PromptDate"), .Field("PenaltyPercent"), 0, Nothing)
                    SetPenaltyRef = SAFServFunctions.ComputePenalty(mDueRef, Today, .Field("PromptDate"), .Field("PenaltyPercent"), 0, Nothing)
                End If
            Else
                ' Payments are walked in date order. While penalties apply and the
                ' document-currency due is positive, each payment adds a penalty, rounded to 2
                ' places, for the balance outstanding before it.
                While Not myPay.EOF
                    If CBool(SAFServFunctions.ParamsValue(Params, "ComputePenalty")) = True And mDue > 0 Then
                        mDate = myPay.Field("DocDate") 'datum platby
                        SetPenalty = SetPenalty + CDec(SAFServFunctions.Round(SAFServFunctions.ComputePenalty(mDue, mDate, .Field("PromptDate"), .Field("PenaltyPercent"), 0, Nothing), 2)) 'prirátať penále
                        SetPenaltyBase = SetPenaltyBase + CDec(SAFServFunctions.Round(SAFServFunctions.ComputePenalty(mDueBase, mDate, .Field("PromptDate"), .Field("PenaltyPercent"), 0, Nothing), 2)) 'prirátať penále
                        SetPenaltyRef = SetPenaltyRef + CDec(SAFServFunctions.Round(SAFServFunctions.ComputePenalty(mDueRef, mDate, .Field("PromptDate"), .Field("PenaltyPercent"), 0, Nothing), 2)) 'prirátať penále
                        ' In the penalty branch the document-currency due also drops by the row's
                        ' DocPenalty, while base and reference drop by the payment amount only.
                        mDue = mDue - CDec(myPay.Field("Amount")) - CDec(myPay.Field("DocPenalty")) 'prepočítať dlh
                        mDueBase = mDueBase - CDec(myPay.Field("AmountBase")) 'prepočítať dlh
                        mDueRef = mDueRef - CDec(myPay.Field("AmountRef")) 'prepočítať dlh
                    Else
                        ' Without penalties, base and reference dues add back PAmountBase and
                        ' PAmountRef, while the document due drops by Amount alone. Example: total
                        ' 1000 with payments 400 and 600 leaves 0.
                        mDue = mDue - CDec(myPay.Field("Amount")) 'vypočítať zostatok
                        mDueBase = mDueBase - CDec(myPay.Field("AmountBase")) + CDec(myPay.Field("PAmountBase")) 'vypočítať zostatok
                        mDueRef = mDueRef - CDec(myPay.Field("AmountRef")) + CDec(myPay.Field("PAmountRef")) 'vypočítať zostatok
                    End If
                    myPay.NextRec()
                End While
            End If

            ' Accumulated penalties are added after all payments, so a fully paid invoice with a
            ' penalty still shows the penalty as due.
            mDue = mDue + SetPenalty
            mDueBase = mDueBase + SetPenaltyBase
            mDueRef = mDueRef + SetPenaltyRef

        End With

        ' With any non-zero remainder all three are written to Params, yet True is still returned
        ' when the document due is 0. Example: due 0 and base 0.01 gives True and writes 0.01 as
        ' DueAmountBase.
        If mDue <> 0 Or mDueBase <> 0 Or mDueRef <> 0 Then
            SAFServFunctions.ParamsValue(Params, "DueAmount") = mDue
            SAFServFunctions.ParamsValue(Params, "DueAmountBase") = mDueBase
            SAFServFunctions.ParamsValue(Params, "DueAmountRef") = mDueRef
            If mDue = 0 Then
                GetBalance = True
            End If
        Else
            GetBalance = True
        End If
Finish:
        ' Reached on success or error; the error state is reset and the return value is whatever
        ' was set before.
        On Error Resume Next
    End Function

    ''' <summary>
    ''' Data migration step for databases whose LastStrucChange option is non-zero and below 36998.
    ''' Update_Table saves the old seller columns of L_PDInvoice into tmpL_PDInvoice; Update_View
    ''' later uses that table to fill company and partner data and then drops it. mData's own
    ''' UpdateTableStruc always runs last.
    ''' </summary>
    Function UpdateTableStruc(ByRef Params As ISAFParams)
        Dim OldVer As Integer
        UpdateTableStruc = Nothing


        OldVer = mSAFConnect.GetOption(0, "Database", "LastStrucChange", 0)
        If (OldVer <> 0) And (OldVer < 36998) Then

            If CStr(SAFServFunctions.ParamsValue(Params, "Action")) = "Update_Table" Then
                ' The seller columns are copied only when the query over them succeeds, so a table
                ' without those columns leaves the temporary table unfilled.
                If SAFServFunctions.RunQuery(mSAFConnect, "SELECT SellerName, SellerAddr, IDSeller FROM L_PDInvoice") Then
                    If SAFServFunctions.ExistsTable(mSAFConnect, "tmpL_PDInvoice") Then
                        ' An existing temporary table is emptied rather than recreated, so
                        ' repeating Update_Table does not duplicate rows.
                        mSAFConnect.ExecuteSQL("DELETE FROM tmpL_PDInvoice")
                    Else
                        mSAFConnect.ExecuteSQL("CREATE TABLE tmpL_PDInvoice (ID int, SellerName nvarchar(255), SellerAddr nvarchar(255), IDSeller int)")
                    End If
                    mSAFConnect.ExecuteSQL("INSERT INTO tmpL_PDInvoice (ID, SellerName, SellerAddr, IDSeller) " & _
                                            "SELECT IDRef, SellerName, SellerAddr, IDSeller FROM L_PDInvoice")
                End If

            ElseIf CStr(SAFServFunctions.ParamsValue(Params, "Action")) = "Update_View" Then
                ' Update_View does nothing unless the temporary table exists, which requires a
                ' previous successful Update_Table.
                If SAFServFunctions.ExistsTable(mSAFConnect, "tmpL_PDInvoice") Then

                    ' IDGRCompany is set first, to the saved seller or the partner when the seller
                    ' is null, because the next statement joins company C on this new value.
                    mSAFConnect.ExecuteSQL("UPDATE D SET IDGRCompany=ISNULL(T.IDSeller,D.IDPartner) " & _
                        "FROM L_PDInvoice L, tmpL_PDInvoice T, GDocument D " & _
                        "WHERE T.ID=L.IDRef AND D.ID=L.IDRef")
                    ' Partner name and address come from the partner company; company name and
                    ' address come from the saved seller values unless they are empty, in which
                    ' case the company record is used.
                    mSAFConnect.ExecuteSQL("UPDATE L SET PartnerName=P.Name, PartnerAddr=P.LocationAddr, " & _
                                                        "CompanyName=(case when T.SellerName=N'' then C.Name else T.SellerName end), " & _
                                                        "CompanyAddr=(case when T.SellerAddr=N'' then C.LocationAddr else T.SellerAddr end) " & _
                        "FROM L_PDInvoice L, tmpL_PDInvoice T, GDocument D, GRCompany P, GRCompany C " & _
                        "WHERE T.ID=L.IDRef AND D.ID=L.IDRef AND P.ID=D.IDPartner AND C.ID=D.IDGRCompany")

                    ' The drop is guarded by an existence check, so running this step twice does
                    ' not raise an error.
                    mSAFConnect.ExecuteSQL("IF OBJECT_ID (N'tmpL_PDInvoice', N'U') IS NOT NULL DROP TABLE tmpL_PDInvoice")
                End If
            End If
        End If

        ' Runs for every call, whatever the version or action, so the generic structure update
        ' always follows the invoice-specific steps.
        mData.Execute("UpdateTableStruc", Params)
    End Function

    ''' <summary>
    ''' Sets RefType to PDInvoice in the caller's Params and asks a VDBalanceDoc object to create
    ''' the balance document; the function returns Nothing.
    ''' </summary>
    Public Function CreateVDBalanceDoc(ByRef pParams As ISAFParams)
        CreateVDBalanceDoc = Nothing

        Dim myDoc As ISAFObject
        myDoc = mSAFConnect.Parent.NewObject("VDBalanceDoc")
        SAFServFunctions.ParamsValue(pParams, "RefType") = "PDInvoice"
        myDoc.Execute("CreateVDBalanceDoc", pParams)
        myDoc = Nothing
    End Function

    ''' <summary>
    ''' Asks GDocument CreateDocument to build a BDBookingO from this invoice, with SourceDoc and
    ''' TargetDoc written into the caller's Params; it returns Nothing.
    ''' </summary>
    Function CreateBDBookingO(ByRef pParams As ISAFParams)
        CreateBDBookingO = Nothing

        Dim myDoc As ISAFObject
        myDoc = mSAFConnect.Parent.NewObject("GDocument")
        SAFServFunctions.ParamsValue(pParams, "SourceDoc") = "PDInvoice"
        SAFServFunctions.ParamsValue(pParams, "TargetDoc") = "BDBookingO"
        myDoc.Execute("CreateDocument", pParams)
        myDoc = Nothing
    End Function

    ''' <summary>
    ''' Passes the caller's Params unchanged to GDocument ChangeCurrency and returns Nothing.
    ''' </summary>
    Function ChangeCurrency(ByRef pParams As ISAFParams)
        ChangeCurrency = Nothing

        Dim myDoc As ISAFObject
        myDoc = mSAFConnect.Parent.NewObject("GDocument")
        myDoc.Execute("ChangeCurrency", pParams)
        myDoc = Nothing
    End Function

    ''' <summary>
    ''' Entry point for named actions. A Nothing params is replaced by a new set that holds pID as
    ''' the first ID when pID is non-zero; a supplied params set is used as is and pID is ignored.
    ''' Option Compare Text makes the name match case-insensitive, and unknown names go to mData.
    ''' </summary>
    Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = Nothing) As Object Implements ISAFObject.Execute

        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams()
            If Not pID = Nothing Then
                SAFServFunctions.ParamsValue(params, "ID", "1") = pID
            End If
        End If

        Select Case name
            Case "AfterUpdate"
                Return AfterUpdate(params)
            Case "ChangeCurrency"
                Return ChangeCurrency(params)
            Case "ChangeDealState"
                Return ChangeDealState(params)
            Case "CreateBankOutgo"
                Return CreateBankOutgo(params)
            Case "CreateBDBookingO"
                Return CreateBDBookingO(params)
            Case "CreateCashOutgo"
                Return CreateCashOutgo(params)
            Case "CreateReceiptD"
                Return CreateReceiptD(params)
            Case "CreateVDBalanceDoc"
                Return CreateVDBalanceDoc(params)
            Case "GetBalance"
                Return GetBalance(params)
            Case "UpdateTableStruc"
                Return UpdateTableStruc(params)
            Case Else
                ' Unknown names go to mData with the same params, so any generic action of the
                ' inner object stays reachable through this wrapper.
                Return mData.Execute(name, params)
        End Select
    End Function

    ''' <summary>
    ''' Builds mData's field list: scalar columns first, then linked objects described by
    ''' LinkObject, a LinkQuery whose &lt;?&gt; placeholder takes a value of this record, and a
    ''' LinkProperty naming the linked object's field (Name) and this object's field (Value). It
    ''' ends by setting the main table, SQL layer and query.
    ''' </summary>
    Private Sub InitFields()
        Dim mFields As ISAFFields
        Dim mField As ISAFField
        mFields = mData.Fields
        ' Existing fields are cleared first, so a repeated call rebuilds the list instead of
        ' adding duplicates.
        mFields.Clear()
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' ID is fixed-length and updateable but carries no SAFIsFromCurrency attribute, unlike
            ' most scalar fields below.
            .Name = "ID"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Fields from APINVOICE to TAXREFUND get SAFIsFromCurrency but no SAFIsUpdateable
            ' attribute, unlike the block that starts at APPROXDIFFERENCE.
            .Name = "APINVOICE"
            .FType = SAFDataType.SAFBoolean
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "COMPANYADDR"
            .FType = SAFDataType.SAFText
            .Size = 127
            ' Text fields of size 127 in this list also set attribute value 1; FILESOURCE, at size
            ' 512, does not.
            .Attributes(CType(1, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "COMPANYNAME"
            .FType = SAFDataType.SAFText
            .Size = 127
            .Attributes(CType(1, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "COUNTRY"
            .FType = SAFDataType.SAFText
            .Size = 127
            .Attributes(CType(1, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "DELIVERYDATE"
            .FType = SAFDataType.SAFDate
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "DELIVERYLOCATION"
            .FType = SAFDataType.SAFText
            .Size = 127
            .Attributes(CType(1, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "FILESOURCE"
            .FType = SAFDataType.SAFText
            .Size = 512
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IMPORTEDTS"
            .FType = SAFDataType.SAFDate
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "INREGIONFLOW"
            .FType = SAFDataType.SAFText
            .Size = 1
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "KMDINF"
            .FType = SAFDataType.SAFBoolean
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "PARTNERADDR"
            .FType = SAFDataType.SAFText
            .Size = 127
            .Attributes(CType(1, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "PARTNERNAME"
            .FType = SAFDataType.SAFText
            .Size = 127
            .Attributes(CType(1, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "PRICECUT"
            .FType = SAFDataType.SAFCurrency
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "PRICELIST"
            .FType = SAFDataType.SAFText
            .Size = 127
            .Attributes(CType(1, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "TAXREFUND"
            .FType = SAFDataType.SAFBoolean
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' SYS_FLAGS follows the ID pattern: fixed-length and updateable, with no
            ' SAFIsFromCurrency.
            .Name = "SYS_FLAGS"
            .FType = SAFDataType.SAFInt
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' From here scalar fields carry both SAFIsFromCurrency and SAFIsUpdateable;
            ' amount-like fields come in plain, Base and Ref triplets, the same three currencies
            ' GetBalance works with.
            .Name = "APPROXDIFFERENCE"
            .FType = SAFDataType.SAFDouble
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "APPROXDIFFERENCEBASE"
            .FType = SAFDataType.SAFDouble
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "APPROXDIFFERENCEREF"
            .FType = SAFDataType.SAFDouble
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        ' Two characters hold both N, the default here, and the SE value that Update writes to a
        ' linked voucher's BookState.
        With mField
            .Name = "BOOKSTATE"
            .FType = SAFDataType.SAFText
            .Size = 2
            .DefaultValue = "N"
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "DEALDATE"
            .FType = SAFDataType.SAFDate
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .IndexType = IndexTypeEnum.SAFIndexed
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Single character holding P or empty, the two values ChangeDealState switches
            ' between.
            .Name = "DEALSTATE"
            .FType = SAFDataType.SAFText
            .Size = 1
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "DESCRIPTION"
            .FType = SAFDataType.SAFLongText
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "DOCDATE"
            .FType = SAFDataType.SAFDate
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .IndexType = IndexTypeEnum.SAFIndexed
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Indexed GUID that Update fills with a new value when blank before saving.
            .Name = "DOCGUID"
            .FType = SAFDataType.SAFGUID
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .IndexType = IndexTypeEnum.SAFIndexed
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "DOCNAME"
            .FType = SAFDataType.SAFText
            .Size = 20
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .IndexType = IndexTypeEnum.SAFIndexed
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "DOCNO"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Single character; AfterUpdate treats F as finished, and Update clears it when the
            ' partner changes.
            .Name = "DOCSTATE"
            .FType = SAFDataType.SAFText
            .Size = 1
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "EXCHANGERATE"
            .FType = SAFDataType.SAFFloat
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "EXCHANGERATEREF"
            .FType = SAFDataType.SAFFloat
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "EXPLANATION"
            .FType = SAFDataType.SAFLongText
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "EXTERNALID"
            .FType = SAFDataType.SAFText
            .Size = 127
            .Attributes(CType(1, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GROSS_NET"
            .FType = SAFDataType.SAFBoolean
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "ISAPPROXIMATED"
            .FType = SAFDataType.SAFBoolean
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Marked read-only as well as updateable; OnDelete and IsValid both read it to lock
            ' certified invoices.
            .Name = "ISCERTIFIED"
            .Attributes(ISAFFieldAttributeEnum.SAFIsReadOnly) = True
            .FType = SAFDataType.SAFBoolean
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "ISCHANGED"
            .FType = SAFDataType.SAFBoolean
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "PENALTYPERCENT"
            .FType = SAFDataType.SAFCurrency
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "PROMPTDATE"
            .FType = SAFDataType.SAFDate
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Twenty characters, indexed; AfterUpdate matches it against voucher ReferenceNo when
            ' joining a newly created invoice.
            .Name = "REFERENCENO"
            .FType = SAFDataType.SAFText
            .Size = 20
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .IndexType = IndexTypeEnum.SAFIndexed
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' The two REXCHANGERATE fields are fixed-length and updateable but lack
            ' SAFIsFromCurrency, unlike the EXCHANGERATE pair above.
            .Name = "REXCHANGERATE"
            .FType = SAFDataType.SAFFloat
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "REXCHANGERATEREF"
            .FType = SAFDataType.SAFFloat
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "SOURCEDOCNO"
            .FType = SAFDataType.SAFText
            .Size = 127
            .Attributes(CType(1, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .IndexType = IndexTypeEnum.SAFIndexed
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' IsValid requires IDGRTAX whenever TAXAMOUNT rounds to a non-zero integer.
            .Name = "TAXAMOUNT"
            .FType = SAFDataType.SAFDouble
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "TAXAMOUNTBASE"
            .FType = SAFDataType.SAFDouble
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "TAXAMOUNTREF"
            .FType = SAFDataType.SAFDouble
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        ' The three totals GetBalance starts from; a negative value in any of them makes it skip
        ' penalties.
        With mField
            .Name = "TOTALAMOUNT"
            .FType = SAFDataType.SAFDouble
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "TOTALAMOUNTBASE"
            .FType = SAFDataType.SAFDouble
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "TOTALAMOUNTREF"
            .FType = SAFDataType.SAFDouble
            .Attributes(ISAFFieldAttributeEnum.SAFIsFromCurrency) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "TS"
            .FType = SAFDataType.SAFDate
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' ID fields are fixed-length longs with attribute value 4; this first group is not
            ' marked updateable, while the group starting at IDPARTNERBACC is.
            .Name = "IDGRTERMPAYMENT"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGRTERMDELIVERY"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGRCOMPCONTPERSON"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDDRINTRTERMDELIVERY"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDDRINTRTRANSPORT"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDDRINTRCUSTOMSPROC"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGRPRICELIST"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Indexed; AfterUpdate keeps GDocRel in step with it, and SAFParamsInfo names the
            ' index I_PDInvoice_IDPDORDER on this field.
            .Name = "IDPDORDER"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .IndexType = IndexTypeEnum.SAFIndexed
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Unique index and the key that the SQL layer joins to GDOCUMENT.ID; SAFParamsInfo
            ' also names it as primary and clustered key, so IDREF and the document ID hold the
            ' same value.
            .Name = "IDREF"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .IndexType = IndexTypeEnum.SAFIndexedUnique
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Loads the GDOCUMENT row whose ID equals this IDREF; it is the only link field that
            ' also sets SAFHasDefaultValue.
            .Name = "GDOCUMENT"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFHasDefaultValue) = True
            .LinkAttributes = CType(4099, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"
            .LinkObject = "GDOCUMENT"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDREF"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Collection of CADOCUMENT rows whose IDPDINVOICE equals IDREF; Delete clears that
            ' column after the invoice is removed.
            .Name = "CADOCUMENT"
            .FType = SAFDataType.SAFObject
            .LinkObject = "CADOCUMENT"
            .LinkAttributes = CType(8192, LinkAttributeEnum)
            .LinkQuery = "IDPDINVOICE=<?>"

            With .LinkProperty
                .Name = "IDPDINVOICE"
                .Value = "IDREF"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' PDINVOICEROW is linked twice, through IDPDINVOICE here and IDDOC in DOCPDINVOICEROW,
            ' with different link attribute values.
            .Name = "PDINVOICEROW"
            .FType = SAFDataType.SAFObject
            .LinkObject = "PDINVOICEROW"
            .LinkAttributes = CType(8195, LinkAttributeEnum)
            .LinkQuery = "IDPDINVOICE=<?>"

            With .LinkProperty
                .Name = "IDPDINVOICE"
                .Value = "IDREF"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "DOCPDINVOICEROW"
            .FType = SAFDataType.SAFObject
            .LinkObject = "PDINVOICEROW"
            .LinkAttributes = CType(8192, LinkAttributeEnum)
            .LinkQuery = "IDDOC=<?>"

            With .LinkProperty
                .Name = "IDDOC"
                .Value = "IDREF"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Lookup pattern used by most links below: the linked object's ID equals the named ID
            ' field of this record, with link attribute 16384.
            .Name = "GRTERMPAYMENT"
            .FType = SAFDataType.SAFObject
            .LinkObject = "GRTERMPAYMENT"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGRTERMPAYMENT"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GRTERMDELIVERY"
            .FType = SAFDataType.SAFObject
            .LinkObject = "GRTERMDELIVERY"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGRTERMDELIVERY"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GRCOMPCONTPERSON"
            .FType = SAFDataType.SAFObject
            .LinkObject = "GRCOMPCONTPERSON"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGRCOMPCONTPERSON"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "DRINTRTERMDELIVERY"
            .FType = SAFDataType.SAFObject
            .LinkObject = "DRINTRTERMDELIVERY"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDDRINTRTERMDELIVERY"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "DRINTRTRANSPORT"
            .FType = SAFDataType.SAFObject
            .LinkObject = "DRINTRTRANSPORT"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDDRINTRTRANSPORT"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "DRINTRCUSTOMSPROC"
            .FType = SAFDataType.SAFObject
            .LinkObject = "DRINTRCUSTOMSPROC"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDDRINTRCUSTOMSPROC"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Prompt dates are keyed on IDPDINVOICE matching IDREF, with link attribute 8193.
            .Name = "GDPROMPTDATE"
            .FType = SAFDataType.SAFObject
            .LinkObject = "GDPROMPTDATE"
            .LinkAttributes = CType(8193, LinkAttributeEnum)
            .LinkQuery = "IDPDINVOICE=<?>"

            With .LinkProperty
                .Name = "IDPDINVOICE"
                .Value = "IDREF"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GRPRICELIST"
            .FType = SAFDataType.SAFObject
            .LinkObject = "GRPRICELIST"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGRPRICELIST"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Unlike the other lookups, the order is matched through its IDREF, not its ID,
            ' against IDPDORDER.
            .Name = "PDORDER"
            .FType = SAFDataType.SAFObject
            .LinkObject = "PDORDER"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "IDREF=<?>"

            With .LinkProperty
                .Name = "IDREF"
                .Value = "IDPDORDER"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' PDRECEIPTD rows keyed on IDPDINVOICE; since IDREF equals the document ID, this
            ' agrees with AfterUpdate's query by IDDoc.
            .Name = "PDRECEIPTD"
            .FType = SAFDataType.SAFObject
            .LinkObject = "PDRECEIPTD"
            .LinkAttributes = CType(8192, LinkAttributeEnum)
            .LinkQuery = "IDPDINVOICE=<?>"

            With .LinkProperty
                .Name = "IDPDINVOICE"
                .Value = "IDREF"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' From here the ID fields are also marked updateable.
            .Name = "IDPARTNERBACC"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDOWNERBACC"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGRDOCSERIES"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGRDOCTYPE"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGAREGISTER1"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGAREGISTER2"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGAREGISTER3"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGAREGISTER4"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGAREGISTER5"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGBREGISTER1"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGBREGISTER2"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGBREGISTER3"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGBREGISTER4"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGBREGISTER5"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDDRSTORE"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGRDEPARTMENT"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGRPROJECT"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGRTAX"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGRCURRENCY"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDSAFUSER"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDOWNER"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Indexed; IsValid requires a non-zero value, and Update compares it with the stored
            ' value to detect a partner change.
            .Name = "IDPARTNER"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .IndexType = IndexTypeEnum.SAFIndexed
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGRCOMPANY"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .IndexType = IndexTypeEnum.SAFIndexed
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDWORKER"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDEREMPLOYEE"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDGDCONTRACT"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "IDSAFFILE"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Indexed; Update moves linked uncertified voucher rows to a new value of this field
            ' and writes NULL when it is 0.
            .Name = "IDBRACCOUNT"
            .FType = SAFDataType.SAFLong
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .IndexType = IndexTypeEnum.SAFIndexed
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Thirty characters, indexed; OnAddNew sets it to PDInvoice and ChangeDealState falls
            ' back to it when DocName is blank.
            .Name = "REFTYPE"
            .FType = SAFDataType.SAFText
            .Size = 30
            .Attributes(ISAFFieldAttributeEnum.SAFIsFixedLen) = True
            .Attributes(CType(4, ISAFFieldAttributeEnum)) = True
            .IndexType = IndexTypeEnum.SAFIndexed
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Voucher rows whose IDSOURCEDOC equals this ID; OnDelete, Update and GetBalance query
            ' the same relation directly with SQL.
            .Name = "SOURCEDOCVDVROW"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "VDVOUCHERROW"
            .LinkAttributes = CType(8192, LinkAttributeEnum)
            .LinkQuery = "IDSOURCEDOC=<?>"

            With .LinkProperty
                .Name = "IDSOURCEDOC"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' PARTNERBACC and OWNERBACC both point at GRBANKACCOUNT, told apart only by the ID
            ' field they read.
            .Name = "PARTNERBACC"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GRBANKACCOUNT"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDPARTNERBACC"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "OWNERBACC"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GRBANKACCOUNT"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDOWNERBACC"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GRDOCSERIES"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GRDOCSERIES"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGRDOCSERIES"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GRDOCTYPE"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GRDOCTYPE"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGRDOCTYPE"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' GRCOMMENT, PREVDOCREL, NEXTDOCREL and GDTAX all key on this record's ID with link
            ' attribute 8193; the two GDOCREL links cover both directions of the relations
            ' AfterUpdate maintains.
            .Name = "GRCOMMENT"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GRCOMMENT"
            .LinkAttributes = CType(8193, LinkAttributeEnum)
            .LinkQuery = "IDGDOCUMENT=<?>"

            With .LinkProperty
                .Name = "IDGDOCUMENT"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "PREVDOCREL"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GDOCREL"
            .LinkAttributes = CType(8193, LinkAttributeEnum)
            .LinkQuery = "IDPREVDOC=<?>"

            With .LinkProperty
                .Name = "IDPREVDOC"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "NEXTDOCREL"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GDOCREL"
            .LinkAttributes = CType(8193, LinkAttributeEnum)
            .LinkQuery = "IDNEXTDOC=<?>"

            With .LinkProperty
                .Name = "IDNEXTDOC"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GDTAX"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GDTAX"
            .LinkAttributes = CType(8193, LinkAttributeEnum)
            .LinkQuery = "IDGDOCUMENT=<?>"

            With .LinkProperty
                .Name = "IDGDOCUMENT"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Bookings of this invoice keyed on IDDOC; Update deletes BBooking rows only for
            ' linked vouchers, not through this link.
            .Name = "JOURNALENTRY"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "BBOOKING"
            .LinkAttributes = CType(4097, LinkAttributeEnum)
            .LinkQuery = "IDDOC=<?>"

            With .LinkProperty
                .Name = "IDDOC"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' The five GAREGISTER and five GBREGISTER links follow the same ID lookup pattern,
            ' each reading its own ID field.
            .Name = "GAREGISTER1"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GAREGISTER1"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGAREGISTER1"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GAREGISTER2"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GAREGISTER2"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGAREGISTER2"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GAREGISTER3"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GAREGISTER3"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGAREGISTER3"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GAREGISTER4"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GAREGISTER4"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGAREGISTER4"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GAREGISTER5"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GAREGISTER5"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGAREGISTER5"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GBREGISTER1"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GBREGISTER1"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGBREGISTER1"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GBREGISTER2"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GBREGISTER2"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGBREGISTER2"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GBREGISTER3"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GBREGISTER3"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGBREGISTER3"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GBREGISTER4"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GBREGISTER4"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGBREGISTER4"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GBREGISTER5"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GBREGISTER5"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGBREGISTER5"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' DRSTORE, GRDEPARTMENT, GRPROJECT, GRTAX and GRCURRENCY are plain lookups by their ID
            ' fields.
            .Name = "DRSTORE"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "DRSTORE"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDDRSTORE"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GRDEPARTMENT"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GRDEPARTMENT"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGRDEPARTMENT"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GRPROJECT"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GRPROJECT"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGRPROJECT"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GRTAX"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GRTAX"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGRTAX"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GRCURRENCY"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GRCURRENCY"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGRCURRENCY"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "SAFUSER"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "SAFUSER"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDSAFUSER"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' OWNER, PARTNER and GRCOMPANY all load GRCOMPANY rows, told apart only by the ID
            ' field used.
            .Name = "OWNER"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GRCOMPANY"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDOWNER"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "PARTNER"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GRCOMPANY"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDPARTNER"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GRCOMPANY"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GRCOMPANY"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGRCOMPANY"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' WORKER and EREMPLOYEE both load EREMPLOYEE, through IDWORKER and IDEREMPLOYEE
            ' respectively.
            .Name = "WORKER"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "EREMPLOYEE"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDWORKER"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "EREMPLOYEE"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "EREMPLOYEE"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDEREMPLOYEE"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Booking orders whose IDSOURCEDOC is this ID, the kind of document CreateBDBookingO
            ' asks GDocument to create.
            .Name = "BDBOOKINGORDER"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "BDBOOKINGO"
            .LinkAttributes = CType(8192, LinkAttributeEnum)
            .LinkQuery = "IDSOURCEDOC=<?>"

            With .LinkProperty
                .Name = "IDSOURCEDOC"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "TJOURNALENTRY"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "BTBOOKING"
            .LinkAttributes = CType(8193, LinkAttributeEnum)
            .LinkQuery = "IDDOC=<?>"

            With .LinkProperty
                .Name = "IDDOC"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' SAFBTRANSACTION is linked twice, through IDSOURCEDOC and IDGDOCUMENT, matching the
            ' two relation entries returned for it by Attributes.
            .Name = "SOURCEDOCSAFBT"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "SAFBTRANSACTION"
            .LinkAttributes = CType(8192, LinkAttributeEnum)
            .LinkQuery = "IDSOURCEDOC=<?>"

            With .LinkProperty
                .Name = "IDSOURCEDOC"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "SAFBTRANSACTION"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "SAFBTRANSACTION"
            .LinkAttributes = CType(8192, LinkAttributeEnum)
            .LinkQuery = "IDGDOCUMENT=<?>"

            With .LinkProperty
                .Name = "IDGDOCUMENT"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "GDCONTRACT"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GDCONTRACT"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDGDCONTRACT"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' DDSTOREDROW is linked through IDGDOCUMENT with 8195 and through IDDOC with 8192 in
            ' DOCDDSDROW.
            .Name = "DDSTOREDROW"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "DDSTOREDROW"
            .LinkAttributes = CType(8195, LinkAttributeEnum)
            .LinkQuery = "IDGDOCUMENT=<?>"

            With .LinkProperty
                .Name = "IDGDOCUMENT"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "DOCDDSDROW"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "DDSTOREDROW"
            .LinkAttributes = CType(8192, LinkAttributeEnum)
            .LinkQuery = "IDDOC=<?>"

            With .LinkProperty
                .Name = "IDDOC"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "SAFFILE"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "SAFFILE"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDSAFFILE"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "SAFNOTEROW"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "SAFNOTEROW"
            .LinkAttributes = CType(8192, LinkAttributeEnum)
            .LinkQuery = "IDGDOCUMENT=<?>"

            With .LinkProperty
                .Name = "IDGDOCUMENT"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            ' Drafts are linked through either of two created-document columns, each compared with
            ' this record's ID.
            .Name = "DOC1DRAFT"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GDDRAFT"
            .LinkAttributes = CType(8192, LinkAttributeEnum)
            .LinkQuery = "IDCREATEDDOC1=<?>"

            With .LinkProperty
                .Name = "IDCREATEDDOC1"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "DOC2DRAFT"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "GDDRAFT"
            .LinkAttributes = CType(8192, LinkAttributeEnum)
            .LinkQuery = "IDCREATEDDOC2=<?>"

            With .LinkProperty
                .Name = "IDCREATEDDOC2"
                .Value = "ID"
            End With

        End With
        mFields.add(mField)
        'Standardne polia
        mField = mFields.newField()
        With mField
            .Name = "BRACCOUNT"
            .FType = SAFDataType.SAFObject
            .Attributes(ISAFFieldAttributeEnum.SAFIsUpdateable) = True
            .LinkObject = "BRACCOUNT"
            .LinkAttributes = CType(16384, LinkAttributeEnum)
            .LinkQuery = "ID=<?>"

            With .LinkProperty
                .Name = "ID"
                .Value = "IDBRACCOUNT"
            End With

        End With
        mFields.add(mField)
        ' Writes go to L_PDINVOICE as the main table, while the SQL layer reads it joined to
        ' GDOCUMENT on IDREF, so fields of both tables appear in one record.
        mData.Attributes(ISAFObjectAttributeEnum.SAFMainTableName) = "L_PDINVOICE"
        mData.Attributes(ISAFObjectAttributeEnum.SAFSQLLayer) = "SELECT * FROM L_PDINVOICE INNER JOIN GDOCUMENT ON L_PDINVOICE.IDREF = GDOCUMENT.ID"

        ' The default query reads PDINVOICE; this, not the SQL layer, is what the object loads
        ' unless a caller sets Query.
        mData.Query = "SELECT * FROM PDINVOICE"
    End Sub

    Private ReadOnly Property ISAFObject_SAFType() As String Implements ISAFObject.SAFType
        Get
            ' This type name is also used inside the class when loading invoices by ID through
            ' InitObject.
            Return "PDInvoice"
        End Get
    End Property

    Private Function ISAFObject_Init() As Boolean Implements ISAFObject.Init
        ' Initialization is left entirely to mData, with the fields InitFields defined on it.
        Return mData.Init()
    End Function

    Private Function ISAFObject_AddNew() As Boolean Implements ISAFObject.AddNew
        ' REFTYPE is set even when the inner AddNew returns False, since OnAddNew runs
        ' unconditionally.
        ISAFObject_AddNew = mData.AddNew

        OnAddNew()
    End Function

    Private Function ISAFObject_CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        ' Update calls this to drop edits before returning False, so a failed save leaves the
        ' stored values in mData.
        Return mData.CancelUpdate()
    End Function

    Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
        ' Navigation members forward to mData, which holds the current record, so Field reads and
        ' every later check follow the position set here.
        Return mData.Move(off, start)
    End Function

    Private Function ISAFObject_FirstRec() As Boolean Implements ISAFObject.FirstRec
        Return mData.FirstRec()
    End Function

    Private Function ISAFObject_LastRec() As Boolean Implements ISAFObject.LastRec
        Return mData.LastRec()
    End Function

    Private Function ISAFObject_PrevRec() As Boolean Implements ISAFObject.PrevRec
        Return mData.PrevRec()
    End Function

    Private Function ISAFObject_NextRec() As Boolean Implements ISAFObject.NextRec
        Return mData.NextRec()
    End Function

    Private ReadOnly Property ISAFObject_Count() As Integer Implements ISAFObject.Count
        Get
            Return mData.Count()
        End Get
    End Property

    Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        ' The three optional flags go to mData unchanged, with the same defaults as the interface.
        Return mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindForward) As Boolean Implements ISAFObject.Find
        Return mData.Find(vFind, direction)
    End Function

    Private Function ISAFObject_ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        Return mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property ISAFObject_LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
        Get
            Return mData.LinkProperty
        End Get
    End Property

    Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        ' All arguments, including the default of -1 rows, go to mData unchanged.
        Return mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    Private ReadOnly Property ISAFObject_Fields() As ISAFFields Implements ISAFObject.Fields
        Get
            Return mData.Fields
        End Get
    End Property

    ''' <summary>
    ''' Reads always come from mData; writes are split three ways by the setter below.
    ''' </summary>
    Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            Return mData.Field(pIndex)
        End Get
        Set(ByVal value As Object)
            ' Object values other than strings are stored directly, even when the name contains a
            ' dot.
            If IsReference(value) AndAlso Not TypeOf value Is String Then
                mData.Field(pIndex) = value
            ElseIf InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                ' The SAFVariant attribute of mData is set to True before every dotted write.
                mData.Attributes(ISAFObjectAttributeEnum.SAFVariant) = True
                Dim idx As Integer
                idx = InStr(1, pIndex, ".", CompareMethod.Binary)
                Dim mProp As ISAFObject
                mProp = mData.Field(Left(pIndex, idx - 1))
                mProp.Field(Mid(pIndex, idx + 1)) = value
            Else
                mData.Field(pIndex) = value

            End If
        End Set
    End Property

    Private Property ISAFObject_Order() As String Implements ISAFObject.Order
        Get
            Return mData.Order
        End Get
        Set(ByVal value As String)
            mData.Order = value
        End Set
    End Property

    Private Property ISAFObject_Filter() As String Implements ISAFObject.Filter
        Get
            Return mData.Filter
        End Get
        Set(ByVal value As String)
            mData.Filter = value
        End Set
    End Property

    Private Property ISAFObject_Query() As String Implements ISAFObject.Query
        Get
            Return mData.Query
        End Get
        Set(ByVal value As String)
            mData.Query = value
        End Set
    End Property

    Private ReadOnly Property ISAFObject_BOF() As Boolean Implements ISAFObject.BOF
        Get
            Return mData.BOF
        End Get
    End Property

    Private ReadOnly Property ISAFObject_EOF() As Boolean Implements ISAFObject.EOF
        Get
            Return mData.EOF
        End Get
    End Property

    Private Property ISAFObject_Bookmark() As Object Implements ISAFObject.Bookmark
        Get
            Return mData.Bookmark
        End Get
        Set(ByVal value As Object)
            mData.Bookmark = value
        End Set
    End Property

    Private Property ISAFObject_Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            Dim mParams As ISAFParams

            ' Several attributes are answered here; all others fall through to mData.
            Select Case index
                Case ISAFObjectAttributeEnum.SAFParamsInfo
                    ' Describes the index on IDPDORDER and names IDREF as clustered and primary
                    ' key, matching the index types set in InitFields.
                    mParams = mSAFConnect.Parent.newISAFParams()
                    SAFServFunctions.ParamsValue(mParams, "I_PDInvoice_IDPDORDER", "Field_1") = "IDPDORDER"
                    SAFServFunctions.ParamsValue(mParams, "Clustered") = "IDREF"
                    SAFServFunctions.ParamsValue(mParams, "Primary") = "IDREF"
                    Return mParams
                Case ISAFObjectAttributeEnum.SAFObjectsRelation
                    ' Forty rows of three columns: related object, column referring to this
                    ' invoice, and a flag that is True only for VDVoucherRow, BDBookingO and
                    ' DOPosition.
                    Dim myrelations(39, 2) As Object

                    myrelations(0, 0) = "CADocument"
                    myrelations(0, 1) = "IDPDINVOICE"
                    myrelations(0, 2) = False

                    myrelations(1, 0) = "PDInvoiceRow"
                    myrelations(1, 1) = "IDPDINVOICE"
                    myrelations(1, 2) = False

                    myrelations(2, 0) = "PDInvoiceRow"
                    myrelations(2, 1) = "IDDOC"
                    myrelations(2, 2) = False

                    myrelations(3, 0) = "GDPromptDate"
                    myrelations(3, 1) = "IDPDINVOICE"
                    myrelations(3, 2) = False

                    myrelations(4, 0) = "PDReceiptD"
                    myrelations(4, 1) = "IDPDINVOICE"
                    myrelations(4, 2) = False

                    myrelations(5, 0) = "VDVoucherRow"
                    myrelations(5, 1) = "IDSOURCEDOC"
                    myrelations(5, 2) = True

                    myrelations(6, 0) = "GRComment"
                    myrelations(6, 1) = "IDGDOCUMENT"
                    myrelations(6, 2) = False

                    myrelations(7, 0) = "GDocRel"
                    myrelations(7, 1) = "IDPREVDOC"
                    myrelations(7, 2) = False

                    myrelations(8, 0) = "GDocRel"
                    myrelations(8, 1) = "IDNEXTDOC"
                    myrelations(8, 2) = False

                    myrelations(9, 0) = "GDTax"
                    myrelations(9, 1) = "IDGDOCUMENT"
                    myrelations(9, 2) = False

                    myrelations(10, 0) = "BBooking"
                    myrelations(10, 1) = "IDDOC"
                    myrelations(10, 2) = False

                    myrelations(11, 0) = "BDBookingO"
                    myrelations(11, 1) = "IDSOURCEDOC"
                    myrelations(11, 2) = True

                    myrelations(12, 0) = "BTBooking"
                    myrelations(12, 1) = "IDDOC"
                    myrelations(12, 2) = False

                    myrelations(13, 0) = "BPBookingRow"
                    myrelations(13, 1) = "IDDOC"
                    myrelations(13, 2) = False

                    myrelations(14, 0) = "BPDaybookRow"
                    myrelations(14, 1) = "IDGDOCUMENT"
                    myrelations(14, 2) = False

                    myrelations(15, 0) = "VPBalanceVoucher"
                    myrelations(15, 1) = "IDGDOCUMENT"
                    myrelations(15, 2) = False

                    myrelations(16, 0) = "VPBalanceDoc"
                    myrelations(16, 1) = "IDGDOCUMENT"
                    myrelations(16, 2) = False

                    myrelations(17, 0) = "VPIBalanceRow"
                    myrelations(17, 1) = "IDGDOCUMENT"
                    myrelations(17, 2) = False

                    myrelations(18, 0) = "VPIBalanceDoc"
                    myrelations(18, 1) = "IDGDOCUMENT"
                    myrelations(18, 2) = False

                    myrelations(19, 0) = "VPIBalanceDoc"
                    myrelations(19, 1) = "IDSOURCEDOC"
                    myrelations(19, 2) = False

                    myrelations(20, 0) = "VPIBalanceDoc"
                    myrelations(20, 1) = "IDSDINVOICE"
                    myrelations(20, 2) = False

                    myrelations(21, 0) = "VPIMadeOutVoucher"
                    myrelations(21, 1) = "IDGDOCUMENT"
                    myrelations(21, 2) = False

                    myrelations(22, 0) = "VPIMadeOutDoc"
                    myrelations(22, 1) = "IDGDOCUMENT"
                    myrelations(22, 2) = False

                    myrelations(23, 0) = "VPIMadeOutPenalty"
                    myrelations(23, 1) = "IDGDOCUMENT"
                    myrelations(23, 2) = False

                    myrelations(24, 0) = "VPFlowRow"
                    myrelations(24, 1) = "IDGDOCUMENT"
                    myrelations(24, 2) = False

                    myrelations(25, 0) = "VPFlowDoc"
                    myrelations(25, 1) = "IDGDOCUMENT"
                    myrelations(25, 2) = False

                    myrelations(26, 0) = "VPSettlVoucher"
                    myrelations(26, 1) = "IDGDOCUMENT"
                    myrelations(26, 2) = False

                    myrelations(27, 0) = "VPSettlDoc"
                    myrelations(27, 1) = "IDGDOCUMENT"
                    myrelations(27, 2) = False

                    myrelations(28, 0) = "SAFBTransaction"
                    myrelations(28, 1) = "IDSOURCEDOC"
                    myrelations(28, 2) = False

                    myrelations(29, 0) = "SAFBTransaction"
                    myrelations(29, 1) = "IDGDOCUMENT"
                    myrelations(29, 2) = False

                    myrelations(30, 0) = "VPTelebankRow"
                    myrelations(30, 1) = "IDGDOCUMENT"
                    myrelations(30, 2) = False

                    myrelations(31, 0) = "DOPosition"
                    myrelations(31, 1) = "IDGDOCUMENT"
                    myrelations(31, 2) = True

                    myrelations(32, 0) = "DDStoreDRow"
                    myrelations(32, 1) = "IDGDOCUMENT"
                    myrelations(32, 2) = False

                    myrelations(33, 0) = "DDStoreDRow"
                    myrelations(33, 1) = "IDDOC"
                    myrelations(33, 2) = False

                    myrelations(34, 0) = "SAFNoteRow"
                    myrelations(34, 1) = "IDGDOCUMENT"
                    myrelations(34, 2) = False

                    myrelations(35, 0) = "SAFNote"
                    myrelations(35, 1) = "IDGDOCUMENT"
                    myrelations(35, 2) = False

                    myrelations(36, 0) = "GDDraft"
                    myrelations(36, 1) = "IDCREATEDDOC1"
                    myrelations(36, 2) = False

                    myrelations(37, 0) = "GDDraft"
                    myrelations(37, 1) = "IDCREATEDDOC2"
                    myrelations(37, 2) = False

                    myrelations(38, 0) = "BPGLedgerRow"
                    myrelations(38, 1) = "IDGDOCUMENT"
                    myrelations(38, 2) = False

                    myrelations(39, 0) = "VPIKMDInf"
                    myrelations(39, 1) = "IDGDOCUMENT"
                    myrelations(39, 2) = False
                    Return myrelations
                Case ISAFObjectAttributeEnum.SAFErrorDescription
                    ' Returns this class's own text from IsValid or Update, not mData's current
                    ' error.
                    Return mErrorDescription
                Case ISAFObjectAttributeEnum.SAFReadOnlyObject
                    Return False
                Case ISAFObjectAttributeEnum.SAFIsDocument
                    Return True
                Case ISAFObjectAttributeEnum.SAFDefaultIndexFields
                    ' A fixed value of 19 is returned instead of mData's setting.
                    Return 19
                Case Else
                    Return mData.Attributes(index)
            End Select
        End Get
        Set(ByVal value As Object)
            ' Every value, object or not, is passed to mData, so only the getter above differs
            ' from plain forwarding.
            If IsReference(value) AndAlso Not TypeOf value Is String Then
                mData.Attributes(index) = value
            Else
                mData.Attributes(index) = value
            End If
        End Set
    End Property

    Private Property ISAFObject_Tag() As Object Implements ISAFObject.Tag
        Get
            Return mData.Tag
        End Get
        Set(ByVal value As Object)
            mData.Tag = value
        End Set
    End Property

    Private Property ISAFObject_SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            Return mSAFConnect
        End Get

        Set(ByVal value As ISAFConnect)
            ' mData is created only on the first assignment; a later connection replaces
            ' mSAFConnect here but does not reach the existing mData, which keeps the connection
            ' it was given.
            mSAFConnect = value
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl()
                ' The wrapper becomes the inner object's parent, and InitFields runs only after
                ' the connection is set, since building fields goes through mData.
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                'Init fields
                InitFields()

            End If
        End Set
    End Property

    Private Property ISAFObject_Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            Return mParent
        End Get

        Set(ByVal value As ISAFObject)
            ' Stored only; this class does not use the parent itself.
            mParent = value
        End Set
    End Property

End Class
