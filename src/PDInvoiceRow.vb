Option Compare Text

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.ServFunctions
Imports Mellaria.SAF.SAFParamsTypeLib

Imports WinWrap
Imports WinWrap.Basic

<ClassInterface(ClassInterfaceType.None)> _
<ComVisible(True)> _
<ProgId("PDInvoiceRow_NET.PDInvoiceRow")> _
<ComDefaultInterface(GetType(ISAFObject))> _
Public Class PDInvoiceRow
    Implements ISAFObject

    Private mSAFConnect As ISAFConnect
    Private mData As ISAFObject
    Private mParent As ISAFObject
    Private mErrorDescription As String = ""

#Region "Extensions"
    Friend Const SAXKey As String = "{00000000-0000-0000-0000-000000000000}"

    Public Function GetStateReferenceNo(ByRef pParams As SAFParamsTypeLib.ISAFParams) As Object
        Dim Code As String
        Dim ID As Integer
        Dim rec As ISAFObject
        Dim OB As ISAFObject
        Dim bob As BasicNoUIObj = Nothing
        Dim result As String = ""
        On Error GoTo Exit_Function
        
        
        rec = mSAFConnect.Parent.InitObject("SELECT TOP 1 R.ID FROM PDInvoiceRow R, PDInvoice P, VDVoucherRow VR WHERE P.ID=R.IDPDInvoice AND P.ID=VR.IDSourceDoc AND VR.IDVDVoucher=" & _
            CStr(CLng(Val(CStr(SAFServFunctions.ParamsValue(pParams, "ID", "1"))))), "", "", "", SAFRecordSetType.SAFRecordSet)

        If rec.EOF Then
            GoTo Exit_Function
        End If

        ID = rec.Field("ID")
        rec = Nothing
        
    
        rec = mSAFConnect.Parent.InitObject(ISAFObject_SAFType, "", "ID=" & ID, "", SAFRecordSetType.SAFSearchCollection)

        Dim OptionValue As String = SAFServFunctions.ParamsValue(pParams, "OptionValue")
        If OptionValue = "" Then
            GoTo Exit_Function
        End If
    
        '
        ' Create a new Basic object
        '
        bob = New BasicNoUIObj
        bob.Secret = New System.Guid(SAXKey)
        bob.Initialize()
        bob.EventMode = True
        bob.AddExtension("$Feature IgnoreOnErrorIntoWithError On", Nothing)
        OB = mSAFConnect.Parent.NewObject("ISAFObject")
        OB.Attributes(ISAFObjectAttributeEnum.SAFPropertyBag) = rec
        bob.AddExtension("-DocOB.", OB)

        Code = "Option Explicit" + vbCrLf + _
        "Public Function ScriptVal" + vbCrLf + _
        vbTab + "ScriptVal=" + OptionValue + vbCrLf + _
        "End Function"
        bob.Code = Code + vbCrLf + _
        "Sub Main" + vbCrLf + _
        "End Sub" + vbCrLf

        If bob.SyntaxCheck() Then
            bob.Run = True
            '
            ' Return a string to VB or VBScript code
            '
            result = bob.Evaluate("ScriptVal")
            result = Replace(result, Chr(34), "")
        End If

        GetStateReferenceNo = result
        
Exit_Function:
        On Error Resume Next
    
        rec = Nothing
        OB = Nothing

        If Not (bob Is Nothing) Then
            bob.Shutdown()
            bob.Disconnect()
            bob = Nothing
        End If

    End Function

    Public Function MoveRow(ByRef pParams As SAFParamsTypeLib.ISAFParams) As Object
        MoveRow = SAFServFunctions.MoveRecord(pParams)
    End Function


#End Region

    Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef params As SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            If pID <> 0 Then SAFServFunctions.ParamsValue(params, "ID", "1") = pID
        End If

        Select Case name
        Case "GetStateReferenceNo"
            ISAFObject_Execute = GetStateReferenceNo(params)
        Case "MoveRow"
            ISAFObject_Execute = MoveRow(params)
        
        Case Else
            ISAFObject_Execute = mData.Execute(name, params, 0)
        End Select
    End Function

#Region "Fields"

    Private Sub InitFields()
        Dim Fields As ISAFFields
        Dim Field As ISAFField

        Fields = mData.Fields
        Fields.Clear()

        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "ID"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFReadonly) = True
            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True

            ' Set the IndexType property
            .IndexType = IndexTypeEnum.SAFClusteredIndex

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "SYS_FLAGS"

            ' Set the FieldType property
            .FType = SAFDataType.SAFLong

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "UNITPRICE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFCy

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "TSDCODE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFString

            ' Set the Size property
            .Size = 127

            .Attributes(ISAFFieldAttributeEnum.SAFVariableLength) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "TAXAMOUNT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDouble

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "TAXAMOUNTBASE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDouble

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "TAXAMOUNTREF"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDouble

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "STATAMOUNT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDouble

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "SOURCEIDFIRST"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            ' Set the IndexType property
            .IndexType = IndexTypeEnum.SAFNonClusteredIndex

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "SOURCEDOCNO"

            ' Set the FieldType property
            .FType = SAFDataType.SAFString

            ' Set the Size property
            .Size = 127

            .Attributes(ISAFFieldAttributeEnum.SAFVariableLength) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

            ' Set the IndexType property
            .IndexType = IndexTypeEnum.SAFNonClusteredIndex

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "SORTNO"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "RETAILTAXAMOUNT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDouble

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "RETAILTAXAMOUNTBASE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDouble

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "RETAILTAXAMOUNTREF"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDouble

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "RETAILAMOUNT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDouble

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "RETAILAMOUNTBASE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDouble

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "RETAILAMOUNTREF"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDouble

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "QUANTITY"

            ' Set the FieldType property
            .FType = SAFDataType.SAFCy

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "PRICECUT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFCy

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "NETMASS"

            ' Set the FieldType property
            .FType = SAFDataType.SAFCy

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "NAME"

            ' Set the FieldType property
            .FType = SAFDataType.SAFString

            ' Set the Size property
            .Size = 127

            .Attributes(ISAFFieldAttributeEnum.SAFVariableLength) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "EXPLANATION"

            ' Set the FieldType property
            .FType = SAFDataType.SAFMemo

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "DOCDATE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDate

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "DELIVERYDATE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDate

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "COUNTRY"

            ' Set the FieldType property
            .FType = SAFDataType.SAFString

            ' Set the Size property
            .Size = 127

            .Attributes(ISAFFieldAttributeEnum.SAFVariableLength) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "COMPLETIONTYPE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFString

            ' Set the Size property
            .Size = 1

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "CNQUANTITY"

            ' Set the FieldType property
            .FType = SAFDataType.SAFCy

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "BASEQUANTITY"

            ' Set the FieldType property
            .FType = SAFDataType.SAFCy

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "ARTICLETYPE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFString

            ' Set the Size property
            .Size = 1

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "AMOUNT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDouble

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "AMOUNTBASE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDouble

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "AMOUNTREF"

            ' Set the FieldType property
            .FType = SAFDataType.SAFDouble

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "ALTUNIT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFString

            ' Set the Size property
            .Size = 127

            .Attributes(ISAFFieldAttributeEnum.SAFVariableLength) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "ALTQUANTITY"

            ' Set the FieldType property
            .FType = SAFDataType.SAFCy

            .Attributes(ISAFFieldAttributeEnum.SAFNoInsert) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGAREGISTER1"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGAREGISTER2"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGAREGISTER3"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGAREGISTER4"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGAREGISTER5"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGBREGISTER1"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGBREGISTER2"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGBREGISTER3"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGBREGISTER4"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGBREGISTER5"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDPDINVOICE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

            ' Set the IndexType property
            .IndexType = IndexTypeEnum.SAFNonClusteredIndex

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDDOC"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDSTATCURRENCY"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDWORKER"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDBRACCOUNT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

            ' Set the IndexType property
            .IndexType = IndexTypeEnum.SAFNonClusteredIndex

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGRCOMPANY"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

            ' Set the IndexType property
            .IndexType = IndexTypeEnum.SAFNonClusteredIndex

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGRDEPARTMENT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

            ' Set the IndexType property
            .IndexType = IndexTypeEnum.SAFNonClusteredIndex

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGRPROJECT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

            ' Set the IndexType property
            .IndexType = IndexTypeEnum.SAFNonClusteredIndex

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGRARTICLE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

            ' Set the IndexType property
            .IndexType = IndexTypeEnum.SAFNonClusteredIndex

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGRARTICLECAT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGRBARCODE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGRUNIT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDGRTAX"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDDRSTORE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDFIRST"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

            ' Set the IndexType property
            .IndexType = IndexTypeEnum.SAFNonClusteredIndex

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "IDRETAILTAX"

            ' Set the FieldType property
            .FType = SAFDataType.SAFInteger

            .Attributes(ISAFFieldAttributeEnum.SAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.SAFNullable) = True

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "VDVOUCHERROW"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "VDVOUCHERROW"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFLeftDistLink

            ' Set the LinkQuery property
            .LinkQuery = "IDPDINVOICEROW=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "IDPDINVOICEROW"

                ' Set the Value property
                .Value = "ID"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GAREGISTER1"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GAREGISTER1"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGAREGISTER1"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GAREGISTER2"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GAREGISTER2"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGAREGISTER2"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GAREGISTER3"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GAREGISTER3"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGAREGISTER3"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GAREGISTER4"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GAREGISTER4"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGAREGISTER4"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GAREGISTER5"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GAREGISTER5"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGAREGISTER5"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GBREGISTER1"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GBREGISTER1"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGBREGISTER1"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GBREGISTER2"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GBREGISTER2"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGBREGISTER2"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GBREGISTER3"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GBREGISTER3"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGBREGISTER3"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GBREGISTER4"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GBREGISTER4"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGBREGISTER4"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GBREGISTER5"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GBREGISTER5"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGBREGISTER5"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "PDINVOICE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "PDINVOICE"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "IDREF=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "IDREF"

                ' Set the Value property
                .Value = "IDPDINVOICE"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "DOC"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "PDINVOICE"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "IDREF=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "IDREF"

                ' Set the Value property
                .Value = "IDDOC"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "STATCURRENCY"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GRCURRENCY"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDSTATCURRENCY"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "WORKER"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "EREMPLOYEE"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDWORKER"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "BRACCOUNT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "BRACCOUNT"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDBRACCOUNT"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GRCOMPANY"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GRCOMPANY"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGRCOMPANY"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GRDEPARTMENT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GRDEPARTMENT"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGRDEPARTMENT"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GRPROJECT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GRPROJECT"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGRPROJECT"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GRARTICLE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GRARTICLE"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGRARTICLE"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GRARTICLECAT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GRARTICLECAT"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGRARTICLECAT"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GRBARCODE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GRBARCODE"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGRBARCODE"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GRUNIT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GRUNIT"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGRUNIT"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "GRTAX"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GRTAX"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDGRTAX"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "DRSTORE"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "DRSTORE"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDDRSTORE"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "NEXT"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "PDINVOICEROW"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFLeftDistLink Or LinkAttributeEnum.SAFPartialLink

            ' Set the LinkQuery property
            .LinkQuery = "IDFIRST=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "IDFIRST"

                ' Set the Value property
                .Value = "ID"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "FIRST"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "PDINVOICEROW"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDFIRST"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Add new ISAFField object
        '
        Field = Fields.newField

        '
        ' Set the field properties...
        '
        With Field
        
            ' Set the Name property
            .Name = "RETAILTAX"

            ' Set the FieldType property
            .FType = SAFDataType.SAFObject

            ' Set the LinkObject property
            .LinkObject = "GRTAX"

            ' Set the LinkAttributes property
            .LinkAttributes = LinkAttributeEnum.SAFDistEquiLink

            ' Set the LinkQuery property
            .LinkQuery = "ID=<?>"

            ' Set the LinkProperty object properties...
            With .LinkProperty

                ' Set the Name property
                .Name = "ID"

                ' Set the Value property
                .Value = "IDRETAILTAX"

            End With

        End With

        '
        ' Append the new ISAFField
        '
        Fields.Add(Field)
        
        '
        ' Set the query to fetch the base records,
        ' add your own filtering criteria if you wish
        '
        mData.Query = "SELECT * FROM PDINVOICEROW"

    End Sub


#End Region

    Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            If Not mData.IsValid Then
                mErrorDescription = CStr(mData.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription))
                ISAFObject_IsValid = False
            ElseIf mData.EOF Then
                ISAFObject_IsValid = True
            Else
                With mData
                    If CDec(.Field("Amount")) = 0 And CDec(.Field("Quantity")) = 0 And CDec(.Field("AltQuantity")) = 0 Then
                        mErrorDescription = mSAFConnect.Parent.Translate("Err_AOrQValueNeeded", SAFLanguageEnum.SAFUserLanguage, SAFLanguageEnum.SAFDefaultLanguage)
                        ISAFObject_IsValid = False
                    ElseIf CInt(.Field("IDGRArticle")) = 0 Then
                        mErrorDescription = mSAFConnect.Parent.Translate("Err_ArticleIDNeeded", SAFLanguageEnum.SAFUserLanguage, SAFLanguageEnum.SAFDefaultLanguage)
                        ISAFObject_IsValid = False
                    Else
                        If CStr(.Field("ArticleType")) = "" Then
                            .Field("ArticleType") = .Field("GRArticle.ArticleType")
                        End If
                        ISAFObject_IsValid = True
                    End If
                End With
            End If
        End Get
    End Property

    Private ReadOnly Property ISAFObject_SAFType() As String Implements ISAFObject.SAFType
        Get
            ISAFObject_SAFType = "PDInvoiceRow"
        End Get
    End Property

    Private Function ISAFObject_CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        ISAFObject_CancelUpdate = mData.CancelUpdate()
    End Function

    Private Function ISAFObject_Delete() As Boolean Implements ISAFObject.Delete
        ISAFObject_Delete = mData.Delete()
    End Function

    Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
        ISAFObject_Move = mData.Move(off, start)
    End Function

    Private Function ISAFObject_FirstRec() As Boolean Implements ISAFObject.FirstRec
        ISAFObject_FirstRec = mData.FirstRec()
    End Function

    Private Function ISAFObject_Init() As Boolean Implements ISAFObject.Init
        If mData.Order = "" Then mData.Order = "SortNo, ID"
        ISAFObject_Init = mData.Init()
        mData.LastRec()
        mData.FirstRec()
    End Function

    Private Function ISAFObject_AddNew() As Boolean Implements ISAFObject.AddNew
        Dim nextSortNo As Integer
        With mData
            .LastRec()
            nextSortNo = CInt(.Field("SortNo")) + 1
            ISAFObject_AddNew = .AddNew()
            .Field("SortNo") = nextSortNo
        End With
    End Function

    Private Function ISAFObject_LastRec() As Boolean Implements ISAFObject.LastRec
        ISAFObject_LastRec = mData.LastRec()
    End Function

    Private Function ISAFObject_NextRec() As Boolean Implements ISAFObject.NextRec
        ISAFObject_NextRec = mData.NextRec()
    End Function

    Private Function ISAFObject_PrevRec() As Boolean Implements ISAFObject.PrevRec
        ISAFObject_PrevRec = mData.PrevRec()
    End Function

    Private Function ISAFObject_Update() As Boolean Implements ISAFObject.Update
        mData.Field("Amount") = SAFServFunctions.Round(mData.Field("Amount"), 2)
        ISAFObject_Update = mData.Update()
    End Function

    Private ReadOnly Property ISAFObject_Count() As Integer Implements ISAFObject.Count
        Get
            ISAFObject_Count = mData.Count
        End Get
    End Property

    Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        ISAFObject_Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindForward) As Boolean Implements ISAFObject.Find
        ISAFObject_Find = mData.Find(vFind, direction)
    End Function

    Private Function ISAFObject_ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        ISAFObject_ChangeStructure = mData.ChangeStructure(newFields)
    End Function

    Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        ISAFObject_GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    Private ReadOnly Property ISAFObject_LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
        Get
            ISAFObject_LinkProperty = mData.LinkProperty
        End Get
    End Property

    Private ReadOnly Property ISAFObject_Fields() As ISAFFields Implements ISAFObject.Fields
        Get
            ISAFObject_Fields = mData.Fields
        End Get
    End Property


    Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            ISAFObject_Field = mData.Field(pIndex)
        End Get
        Set(ByVal Value As Object)
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Field(pIndex) = Value
            Else
                If InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                    mData.Attributes(ISAFObjectAttributeEnum.SAFPropertyBagRef) = True
                    Dim dotPos As Integer = InStr(1, pIndex, ".", CompareMethod.Binary)
                    With CType(mData.Field(Left(pIndex, dotPos - 1)), ISAFObject)
                        .Field(Mid(pIndex, dotPos + 1)) = Value
                    End With
                Else
                    mData.Field(pIndex) = Value
                End If
            End If
        End Set
    End Property

    Private Property ISAFObject_Order() As String Implements ISAFObject.Order
        Get
            ISAFObject_Order = mData.Order
        End Get
        Set(ByVal Value As String)
            mData.Order = Value
        End Set
    End Property

    Private Property ISAFObject_Filter() As String Implements ISAFObject.Filter
        Get
            ISAFObject_Filter = mData.Filter
        End Get
        Set(ByVal Value As String)
            mData.Filter = Value
        End Set
    End Property

    Private Property ISAFObject_Query() As String Implements ISAFObject.Query
        Get
            ISAFObject_Query = mData.Query
        End Get
        Set(ByVal Value As String)
            mData.Query = Value
        End Set
    End Property

    Private ReadOnly Property ISAFObject_BOF() As Boolean Implements ISAFObject.BOF
        Get
            ISAFObject_BOF = mData.BOF
        End Get
    End Property

    Private ReadOnly Property ISAFObject_EOF() As Boolean Implements ISAFObject.EOF
        Get
            ISAFObject_EOF = mData.EOF
        End Get
    End Property

    Private Property ISAFObject_Bookmark() As Object Implements ISAFObject.Bookmark
        Get
            ISAFObject_Bookmark = mData.Bookmark
        End Get
        Set(ByVal Value As Object)
            mData.Bookmark = Value
        End Set
    End Property

    Private Property ISAFObject_Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            Select Case index
            Case ISAFObjectAttributeEnum.SAFClusteredQueryParams
                Dim Params As SAFParamsTypeLib.ISAFParams
                Params = mSAFConnect.Parent.newISAFParams
                SAFServFunctions.ParamsValue(Params, "Clustered") = "IDDoc"
                SAFServFunctions.ParamsValue(Params, "I_PDInvoiceRow_IDFirst_IDDRStore", "Field_1") = "IDFirst"
                SAFServFunctions.ParamsValue(Params, "I_PDInvoiceRow_IDFirst_IDDRStore", "Field_2") = "IDDRStore"
                SAFServFunctions.ParamsValue(Params, "Primary") = "ID"
                SAFServFunctions.ParamsValue(Params, "I_PDInvoiceRow_SOURCEIDFIRST", "Field_1") = "SOURCEIDFIRST"
                SAFServFunctions.ParamsValue(Params, "I_PDInvoiceRow_SOURCEDOCNO", "Field_1") = "SOURCEDOCNO"
                SAFServFunctions.ParamsValue(Params, "I_PDInvoiceRow_IDPDINVOICE", "Field_1") = "IDPDINVOICE"
                SAFServFunctions.ParamsValue(Params, "I_PDInvoiceRow_IDBRACCOUNT", "Field_1") = "IDBRACCOUNT"
                SAFServFunctions.ParamsValue(Params, "I_PDInvoiceRow_IDGRCOMPANY", "Field_1") = "IDGRCOMPANY"
                SAFServFunctions.ParamsValue(Params, "I_PDInvoiceRow_IDGRDEPARTMENT", "Field_1") = "IDGRDEPARTMENT"
                SAFServFunctions.ParamsValue(Params, "I_PDInvoiceRow_IDGRPROJECT", "Field_1") = "IDGRPROJECT"
                SAFServFunctions.ParamsValue(Params, "I_PDInvoiceRow_IDGRARTICLE", "Field_1") = "IDGRARTICLE"
                SAFServFunctions.ParamsValue(Params, "I_PDInvoiceRow_IDFIRST", "Field_1") = "IDFIRST"
                ISAFObject_Attributes = Params
            Case ISAFObjectAttributeEnum.SAFDistrEquivLinks
                Dim Links(2, 2) As Object
                Links(0, 0) = "VDVoucherRow" : Links(0, 1) = "IDPDINVOICEROW" : Links(0, 2) = True
                Links(1, 0) = "PDInvoiceRow" : Links(1, 1) = "IDFIRST" : Links(1, 2) = False
                Links(2, 0) = "VPIKMDInf" : Links(2, 1) = "IDPDINVOICEROW" : Links(2, 2) = False
                ISAFObject_Attributes = Links
            Case ISAFObjectAttributeEnum.SAFErrorDescription
                ISAFObject_Attributes = mErrorDescription
            Case ISAFObjectAttributeEnum.SAFEOF
                ISAFObject_Attributes = False
            Case ISAFObjectAttributeEnum.SAFUpdateable
                ISAFObject_Attributes = True
            Case ISAFObjectAttributeEnum.SAFFieldCount
                ISAFObject_Attributes = 59
            Case ISAFObjectAttributeEnum.SAFNextRecord, ISAFObjectAttributeEnum.SAFPreviousRecord
                Dim moveParams As SAFParamsTypeLib.ISAFParams
                moveParams = mSAFConnect.Parent.newISAFParams
                SAFServFunctions.ParamsValue(moveParams, "OB") = mData
                SAFServFunctions.ParamsValue(moveParams, "Direction") = index
                ISAFObject_Attributes = MoveRow(moveParams)
            Case ISAFObjectAttributeEnum.SAFOption
                ISAFObject_Attributes = True
            Case Else
                ISAFObject_Attributes = mData.Attributes(index)
            End Select
        End Get
        Set(ByVal Value As Object)
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Attributes(index) = Value
            Else
                mData.Attributes(index) = Value
            End If
        End Set
    End Property

    Private Property ISAFObject_Tag() As Object Implements ISAFObject.Tag
        Get
            ISAFObject_Tag = mData.Tag
        End Get
        Set(ByVal Value As Object)
            mData.Tag = Value
        End Set
    End Property

    Private Property ISAFObject_SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            ISAFObject_SAFConnect = mSAFConnect
        End Get
        Set(ByVal Value As ISAFConnect)
            mSAFConnect = Value

            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property

    Private Property ISAFObject_Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            ISAFObject_Parent = mParent
        End Get
        Set(ByVal Value As ISAFObject)
            mParent = Value
        End Set
    End Property


End Class
