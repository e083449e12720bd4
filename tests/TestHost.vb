''' <summary>
''' A server stand-in over a new in-memory database, as the host starts the plug-ins, with a
''' callback that answers Yes/No questions from the given lines and writes into Output.
''' </summary>
Public Class TestHost

    Public ReadOnly Server As New SAFServer("Data Source=:memory:", 1, GetType(PDInvoice).Assembly)
    Public ReadOnly Output As New StringWriter
    Public ReadOnly Callback As ConsoleCallback

    Public Sub New(Optional ByVal answers As String = "")
        Callback = New ConsoleCallback(New StringReader(answers), Output)
        Server.Connection.Attributes(ISAFConnectAttributeEnum.SAFCallBack) = Callback
    End Sub

    Public Sub Sql(ByVal ParamArray statements() As String)
        For Each statement In statements
            Server.Connection.ExecuteSQL(statement)
        Next
    End Sub

    ''' <summary>The first column of each row.</summary>
    Public Function Column(ByVal sql As String, ByVal ParamArray values() As Object) As List(Of Object)
        Return Server.Connection.Query(sql, values).Select(Function(row) row.Values.First()).ToList()
    End Function

    Public Function Open(ByVal name As String, ByVal id As Integer) As ISAFObject
        Return Server.InitObject(name, "", "ID=" & id)
    End Function

    ''' <summary>A saved invoice, made as the host does it: AddNew, fields, IsValid, Update.</summary>
    Public Function NewInvoice(ByVal ParamArray fields() As String) As Integer
        Dim invoice = Server.NewObject("PDInvoice")
        invoice.AddNew()
        invoice.Field("IDPartner") = 3
        For Each pair In fields
            invoice.Field(pair.Split("="c)(0)) = pair.Split("="c)(1)
        Next
        Assert.True(invoice.IsValid AndAlso invoice.Update())
        Return invoice.Field("ID")
    End Function

    ''' <summary>Params as the host passes them: ID 1, CallBack, then each Name=Value.</summary>
    Public Function Params(ByVal id As Integer, ByVal ParamArray pairs() As String) As ISAFParams
        Dim result = Server.newISAFParams()
        SAFServFunctions.ParamsValue(result, "ID", "1") = id
        SAFServFunctions.ParamsValue(result, "CallBack") = Callback
        For Each pair In pairs
            SAFServFunctions.ParamsValue(result, pair.Split("="c)(0)) = pair.Split("="c)(1)
        Next
        Return result
    End Function

End Class
