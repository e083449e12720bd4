''' <summary>
''' The start: one short console program that does the host's part. It opens the database file,
''' hands the plug-in assembly to the server stand-in and drives one object through ISAFObject.
''' </summary>
Module Program

    Function Main(ByVal args() As String) As Integer
        ' Expects at least three arguments: the database file, then "sql" or an object name, then
        ' the statement or command; the return value is the exit code (2 for usage, 1 for an
        ' error, else what Run returns).
        If args.Length < 3 Then
            Console.WriteLine("usage: SAFHost <database file> sql ""<statement>""" & vbLf &
                              "       SAFHost <database file> <Object> new|edit <ID>|delete <ID>|show <ID>|execute <ID> <Action> [Name=Value | Field …]")
            Return 2
        End If
        ' User ID 1 is fixed, and the assembly holding PDInvoice is handed over so its ProgId
        ' classes can be created by class name.
        Dim server As New SAFServer("Data Source=" & args(0), 1, GetType(PDInvoice).Assembly)
        Dim callback As New ConsoleCallback()
        ' The callback is stored as a connection attribute so code that reads SAFCallBack writes
        ' and asks on this console; the same instance is also passed into execute's parameters.
        server.Connection.Attributes(ISAFConnectAttributeEnum.SAFCallBack) = callback
        ' Any exception from Run ends in "Error:" and exit code 1, including a non-numeric ID
        ' failing CInt, a missing ID argument, or a pair with no "=".
        Try
            Return Run(server, callback, args)
        Catch ex As Exception
            Console.WriteLine("Error: " & ex.Message)
            Return 1
        End Try
    End Function

    Private Function Run(ByVal server As SAFServer, ByVal callback As ConsoleCallback, ByVal args() As String) As Integer
        If args(1).Equals("sql", StringComparison.OrdinalIgnoreCase) Then
            ' Only SELECT text is rewritten here and printed row by row as Name=Value; every other
            ' statement goes to ExecuteSQL, which rewrites it itself and returns the changed-row
            ' count.
            If args(2).TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then
                For Each row In server.Connection.Query(SAFConnection.Rewrite(args(2)))
                    Console.WriteLine(String.Join(" ", row.Select(Function(c) c.Key & "=" & SAFServer.FormatValue(c.Value))))
                Next
            Else
                Console.WriteLine(server.Connection.ExecuteSQL(args(2)) & " row(s)")
            End If
            Return 0
        End If

        Dim command = args(2).ToLowerInvariant()
        Dim obj As ISAFObject
        ' "execute 0" runs the action on a fresh object with no record loaded; every other command
        ' except new loads one record with the filter "ID=n", e.g. "Invoice show 7" gives
        ' InitObject("Invoice", "", "ID=7").
        If command = "new" OrElse (command = "execute" AndAlso CInt(args(3)) = 0) Then
            obj = server.NewObject(args(1))
        Else
            obj = server.InitObject(args(1), "", "ID=" & CInt(args(3)))
            If obj.EOF Then
                Console.WriteLine(args(1) & " " & args(3) & " not found")
                Return 1
            End If
        End If

        Select Case command
            Case "new", "edit"
                If command = "new" Then obj.AddNew()
                ' edit skips four arguments because args(3) is the ID; new has no ID, so its pairs
                ' start at args(3).
                For Each pair In args.Skip(If(command = "new", 3, 4))
                    ' The limit of 2 keeps any further "=" inside the value.
                    Dim parts = pair.Split("="c, 2)
                    obj.Field(parts(0)) = parts(1)
                Next
                ' Update is reached only when IsValid is true, so both failures report the
                ' object's SAFErrorDescription.
                If Not (obj.IsValid AndAlso obj.Update()) Then
                    Console.WriteLine("Error: " & obj.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription))
                    Return 1
                End If
                Console.WriteLine("ID=" & obj.Field("ID"))
            Case "delete"
                Console.WriteLine("Deleted: " & obj.Delete())
            Case "show"
                For Each name In args.Skip(4)
                    Console.WriteLine(name & "=" & SAFServer.FormatValue(obj.Field(name)))
                Next
            Case "execute"
                Dim params = server.newISAFParams()
                ' Record ID and callback go in first, so a user pair with the same name later
                ' overwrites them.
                SAFServFunctions.ParamsValue(params, "ID", "1") = CInt(args(3))
                SAFServFunctions.ParamsValue(params, "CallBack") = callback
                For Each pair In args.Skip(5)
                    Dim parts = pair.Split("="c, 2)
                    ' "Parent.Child=Value" sets a child node, e.g. "Line.Qty=3" sets Line/Qty to
                    ' the string "3"; a plain name passes "" as the child.
                    Dim names = parts(0).Split("."c, 2)
                    SAFServFunctions.ParamsValue(params, names(0), If(names.Length > 1, names(1), "")) = parts(1)
                Next
                ' Params are printed after the action because Execute takes them ByRef and may
                ' change them.
                Console.WriteLine("Result: " & SAFServer.FormatValue(obj.Execute(args(4), params)))
                Console.WriteLine("Params:" & SAFServer.FormatParams(params))
            Case Else
                Console.WriteLine("unknown command " & args(2))
                Return 2
        End Select
        ' Lists the calls recorded during this command.
        For Each hostCall In server.Calls
            Console.WriteLine("Call: " & hostCall)
        Next
        Return 0
    End Function

End Module
