' Stand-in for the server's helper library (Mellaria.SAF.ServFunctions), which cannot be had here.
' Only the members that the plug-ins call.
Namespace Mellaria.SAF.ServFunctions

    Public Module SAFServFunctions

        ''' <summary>
        ''' The value of child pName (or of its child pSub). A missing name reads as Nothing, and
        ''' name "" is the node's own value. Setting makes the nodes that are missing.
        ''' </summary>
        Public Property ParamsValue(ByVal pParams As ISAFParams, ByVal pName As String, Optional ByVal pSub As String = "") As Object
            Get
                Dim node = If(pName = "", pParams, pParams.Item(pName))
                If node IsNot Nothing AndAlso pSub <> "" Then node = node.Item(pSub)
                Return If(node Is Nothing, Nothing, node.Value)
            End Get
            Set(ByVal value As Object)
                Dim node = If(pName = "", pParams, If(pParams.Item(pName), pParams.Add(pName)))
                If pSub <> "" Then node = If(node.Item(pSub), node.Add(pSub))
                node.Value = value
            End Set
        End Property

        Public Function ParamsObject(ByVal pParams As ISAFParams, ByVal pName As String) As List(Of ISAFParams)
            Dim node = pParams.Item(pName)
            Return If(node Is Nothing, New List(Of ISAFParams), node.Children)
        End Function

        Public Function ParamsCount(ByVal pParams As ISAFParams, ByVal pName As String) As Integer
            Return ParamsObject(pParams, pName).Count
        End Function

        ''' <summary>
        ''' Adds a stored-procedure argument under SPParams, in index order. The type, direction and
        ''' size are ADO's and only matter to a real database call.
        ''' </summary>
        Public Sub AddSPParams(ByVal pParams As ISAFParams, ByVal pIndex As Integer, ByVal pType As Integer, ByVal pDirection As Integer, ByVal pValue As Object, ByVal pSize As Integer)
            ParamsValue(pParams, "SPParams", CStr(pIndex)) = pValue
        End Sub

        ''' <summary>
        ''' pPercent of pAmount for every day that pDate lies after pPromptDate; 0 when not late or
        ''' when there is no prompt date. The two last arguments are 0 and Nothing at every call.
        ''' </summary>
        Public Function ComputePenalty(ByVal pAmount As Decimal, ByVal pDate As Date, ByVal pPromptDate As Date, ByVal pPercent As Decimal, Optional ByVal pType As Integer = 0, Optional ByVal pParams As Object = Nothing) As Decimal
            If pPromptDate = Nothing OrElse pDate.Date <= pPromptDate.Date Then Return 0
            Return pAmount * pPercent / 100 * (pDate.Date - pPromptDate.Date).Days
        End Function

        ''' <summary>Rounds half away from zero.</summary>
        Public Function Round(ByVal pValue As Object, ByVal pDigits As Integer) As Decimal
            Return Math.Round(CDec(pValue), pDigits, MidpointRounding.AwayFromZero)
        End Function

        ''' <summary>The number as an invariant SQL literal.</summary>
        Public Function SQLDouble(ByVal pValue As Object) As String
            Return CDbl(pValue).ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>True when the query runs.</summary>
        Public Function RunQuery(ByVal pConnect As ISAFConnect, ByVal pSQL As String) As Boolean
            Try
                pConnect.ExecuteSQL(pSQL)
                Return True
            Catch
                Return False
            End Try
        End Function

        Public Function ExistsTable(ByVal pConnect As ISAFConnect, ByVal pTable As String) As Boolean
            Return RunQuery(pConnect, "SELECT * FROM " & pTable & " WHERE 1=0")
        End Function

        ''' <summary>
        ''' Moves the object in "OB" to its next record, or to its previous one when "Direction" is
        ''' SAFPreviousRecord. Returns True while it stands on a record.
        ''' </summary>
        Public Function MoveRecord(ByVal pParams As ISAFParams) As Object
            Dim ob As ISAFObject = ParamsValue(pParams, "OB")
            If CType(ParamsValue(pParams, "Direction"), ISAFObjectAttributeEnum) = ISAFObjectAttributeEnum.SAFPreviousRecord Then
                Return ob.PrevRec()
            End If
            Return ob.NextRec()
        End Function

    End Module

End Namespace
