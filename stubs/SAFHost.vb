' Stand-in for the application server that hosts the plug-ins, which cannot be had here: the server,
' its connection, the generic data object and a console callback, over one SQLite connection in
' place of SQL Server. Host business objects that this project does not hold only record their
' calls in SAFServer.Calls.
Namespace Mellaria.SAF.Host

    Public Class SAFServer
        Implements ISAFServer

        ''' <summary>Each call to a host business object, as "Object.Action name=value …".</summary>
        Public ReadOnly Calls As New List(Of String)
        Public ReadOnly Connection As SAFConnection
        Private ReadOnly mClasses As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Opens the database, applies SAFDatabase.sql (found beside the assemblies) when it is empty,
        ''' and maps the class name of each ProgId in the plug-in assemblies to its class.
        ''' </summary>
        Public Sub New(ByVal connectionString As String, ByVal userID As Integer, ByVal ParamArray plugIns() As Assembly)
            Connection = New SAFConnection(Me, New SqliteConnection(connectionString), userID)
            If CLng(Connection.Query("SELECT COUNT(*) AS N FROM sqlite_master")(0)("N")) = 0 Then
                Connection.Run(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "SAFDatabase.sql")))
            End If
            For Each plugIn In plugIns
                For Each t In plugIn.GetTypes()
                    Dim progId = t.GetCustomAttribute(Of ProgIdAttribute)()
                    If progId IsNot Nothing Then mClasses(progId.Value.Substring(progId.Value.LastIndexOf("."c) + 1)) = t
                Next
            Next
        End Sub

        ''' <summary>A plug-in of that class name with its SAFConnect set, else a generic object.</summary>
        Public Function NewObject(ByVal name As String) As ISAFObject Implements ISAFServer.NewObject
            Dim plugIn As Type = Nothing
            Dim obj As ISAFObject
            If mClasses.TryGetValue(name, plugIn) Then
                obj = CType(Activator.CreateInstance(plugIn), ISAFObject)
            Else
                obj = New SAFDataObject(Me, name) With {.Query = "SELECT * FROM " & name}
            End If
            obj.SAFConnect = Connection
            Return obj
        End Function

        ''' <summary>A SELECT runs as a record set; any other source is opened with the filter.</summary>
        Public Function InitObject(ByVal source As String, Optional ByVal reserved1 As String = "", Optional ByVal filter As String = "", Optional ByVal reserved2 As String = "", Optional ByVal type As SAFRecordSetType = SAFRecordSetType.SAFRecordSet) As ISAFObject Implements ISAFServer.InitObject
            Dim obj As ISAFObject
            If source.TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then
                obj = New SAFDataObject(Me, "") With {.Query = source, .SAFConnect = Connection}
            Else
                obj = NewObject(source)
                obj.Filter = filter
            End If
            obj.Init()
            Return obj
        End Function

        Public Function Translate(ByVal key As String, Optional ByVal language As SAFLanguageEnum = SAFLanguageEnum.SAFUserLanguage, Optional ByVal fallback As SAFLanguageEnum = SAFLanguageEnum.SAFDefaultLanguage) As String Implements ISAFServer.Translate
            Return key
        End Function

        Public Function newISAFParams() As ISAFParams Implements ISAFServer.newISAFParams
            Return New SAFParams
        End Function

        Friend Function Record(ByVal objectName As String, ByVal action As String, ByVal params As ISAFParams) As Boolean
            Calls.Add(objectName & "." & action & If(params Is Nothing, "", FormatParams(params)))
            Return True
        End Function

        ''' <summary>" name=value" for each node; a child is named parent.child.</summary>
        Public Shared Function FormatParams(ByVal params As ISAFParams, Optional ByVal prefix As String = "") As String
            Dim text As String = ""
            For Each node In params.Children
                If node.Value IsNot Nothing OrElse node.Children.Count = 0 Then text &= " " & prefix & node.Name & "=" & FormatValue(node.Value)
                text &= FormatParams(node, prefix & node.Name & ".")
            Next
            Return text
        End Function

        Public Shared Function FormatValue(ByVal value As Object) As String
            If TypeOf value Is ISAFObject Then Return CType(value, ISAFObject).SAFType
            If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            If value Is Nothing OrElse TypeOf value Is IConvertible Then Return Convert.ToString(value, CultureInfo.InvariantCulture)
            Return value.GetType().Name
        End Function
    End Class

    Public Class SAFConnection
        Implements ISAFConnect

        Private ReadOnly mServer As SAFServer
        Private ReadOnly mDb As SqliteConnection
        Private ReadOnly mAttributes As New Dictionary(Of ISAFConnectAttributeEnum, Object)

        Friend Sub New(ByVal server As SAFServer, ByVal db As SqliteConnection, ByVal userID As Integer)
            mServer = server
            mDb = db
            mDb.Open()
            Me.UserID = userID
        End Sub

        Public ReadOnly Property Parent As ISAFServer Implements ISAFConnect.Parent
            Get
                Return mServer
            End Get
        End Property

        Public ReadOnly Property UserID As Integer Implements ISAFConnect.UserID

        Public Property Attributes(ByVal index As ISAFConnectAttributeEnum) As Object Implements ISAFConnect.Attributes
            Get
                Return If(mAttributes.ContainsKey(index), mAttributes(index), Nothing)
            End Get
            Set(ByVal value As Object)
                mAttributes(index) = value
            End Set
        End Property

        ''' <summary>Runs the statement in SQLite's dialect; returns the rows it changed.</summary>
        Public Function ExecuteSQL(ByVal sql As String, Optional ByVal mode As SQLExecuteEnum = SQLExecuteEnum.SQLForeignKey) As Object Implements ISAFConnect.ExecuteSQL
            Return Run(Rewrite(sql))
        End Function

        Public Function GetUserOption(ByVal userID As Integer, ByVal section As String, ByVal name As String, Optional ByVal defaultValue As Object = Nothing) As Object Implements ISAFConnect.GetUserOption
            Dim rows = Query("SELECT Value FROM SAFOption WHERE IDSAFUser=@p0 AND Section=@p1 AND Name=@p2", userID, section, name)
            Return If(rows.Count = 0, defaultValue, rows(0)("Value"))
        End Function

        Public Function GetOption(ByVal userID As Integer, ByVal section As String, ByVal name As String, Optional ByVal defaultValue As Object = Nothing) As Object Implements ISAFConnect.GetOption
            Return GetUserOption(userID, section, name, defaultValue)
        End Function

        ''' <summary>Records the call (ExecuteSP with its procedure Name and SPParams) and returns True.</summary>
        Public Function Execute(ByVal name As String, ByRef params As ISAFParams) As Object Implements ISAFConnect.Execute
            Return mServer.Record("SAFConnect", name, params)
        End Function

        Public Function GetISAFObjectImpl() As ISAFObject Implements ISAFConnect.GetISAFObjectImpl
            Return New SAFDataObject(mServer, "")
        End Function

        ''' <summary>Runs SQLite SQL with values as parameters @p0, @p1, …; returns the rows changed.</summary>
        Public Function Run(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Using command = NewCommand(sql, values)
                Return command.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>The rows of a SQLite SELECT; NULL reads as Nothing.</summary>
        Public Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As List(Of Dictionary(Of String, Object))
            Dim rows As New List(Of Dictionary(Of String, Object))
            Using command = NewCommand(sql, values), reader = command.ExecuteReader()
                While reader.Read()
                    Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    For i = 0 To reader.FieldCount - 1
                        If Not row.ContainsKey(reader.GetName(i)) Then row(reader.GetName(i)) = If(reader.IsDBNull(i), Nothing, reader.GetValue(i))
                    Next
                    rows.Add(row)
                End While
            End Using
            Return rows
        End Function

        Private Function NewCommand(ByVal sql As String, ByVal values() As Object) As SqliteCommand
            Dim command = mDb.CreateCommand()
            command.CommandText = sql
            For i = 0 To values.Length - 1
                Dim value = values(i)
                If TypeOf value Is Decimal Then value = CDbl(value)
                command.Parameters.AddWithValue("@p" & i, If(value, DBNull.Value))
            Next
            Return command
        End Function

        ''' <summary>
        ''' Rewrites only what SQLite lacks of the plug-ins' SQL Server SQL: with (nolock), N'…',
        ''' isnull(, SELECT TOP n, IF OBJECT_ID(…) IS NOT NULL DROP TABLE, and UPDATE alias … FROM.
        ''' </summary>
        Public Shared Function Rewrite(ByVal sql As String) As String
            Const Options = RegexOptions.IgnoreCase Or RegexOptions.Singleline
            ' Each literal is matched whole, so text inside it is never taken for an N prefix.
            sql = Regex.Replace(sql, "(\bN)?('(?:[^']|'')*')", "$2")
            sql = Regex.Replace(sql, "\s*with\s*\(\s*nolock\s*\)", "", Options)
            sql = Regex.Replace(sql, "\bisnull\s*\(", "ifnull(", Options)
            sql = Regex.Replace(sql, "^\s*SELECT\s+TOP\s+(\d+)\s+(.*)$", "SELECT $2 LIMIT $1", Options)
            sql = Regex.Replace(sql, "^\s*IF\s+OBJECT_ID\s*\(.*?\)\s+IS\s+NOT\s+NULL\s+DROP\s+TABLE\s+(\w+)", "DROP TABLE IF EXISTS $1", Options)
            Dim update = Regex.Match(sql, "^\s*UPDATE\s+(\w+)\s+SET\s+(.*?)\s+FROM\s+(.*?)\s+WHERE\s+(.*)$", Options)
            If update.Success Then
                Dim sources = update.Groups(3).Value.Split(","c).Select(Function(s) s.Trim()).ToList()
                Dim target = sources.Find(Function(s) s.EndsWith(" " & update.Groups(1).Value, StringComparison.OrdinalIgnoreCase))
                If target IsNot Nothing Then
                    sources.Remove(target)
                    sql = "UPDATE " & target.Split(" "c)(0) & " AS " & update.Groups(1).Value & " SET " & update.Groups(2).Value &
                        " FROM " & String.Join(", ", sources) & " WHERE " & update.Groups(4).Value
                End If
            End If
            Return sql
        End Function
    End Class

    Public Class SAFProperty
        Implements ISAFProperty
        Public Property Name As String Implements ISAFProperty.Name
        Public Property Value As Object Implements ISAFProperty.Value
    End Class

    Public Class SAFField
        Implements ISAFField

        Private ReadOnly mAttributes As New HashSet(Of ISAFFieldAttributeEnum)

        Public Property Name As String Implements ISAFField.Name
        Public Property FType As SAFDataType Implements ISAFField.FType
        Public Property Size As Integer Implements ISAFField.Size
        Public Property DefaultValue As Object Implements ISAFField.DefaultValue
        Public Property IndexType As IndexTypeEnum Implements ISAFField.IndexType
        Public Property LinkObject As String Implements ISAFField.LinkObject
        Public Property LinkAttributes As LinkAttributeEnum Implements ISAFField.LinkAttributes
        Public Property LinkQuery As String Implements ISAFField.LinkQuery
        Public ReadOnly Property LinkProperty As ISAFProperty = New SAFProperty Implements ISAFField.LinkProperty

        Public Property Attributes(ByVal index As ISAFFieldAttributeEnum) As Boolean Implements ISAFField.Attributes
            Get
                Return mAttributes.Contains(index)
            End Get
            Set(ByVal value As Boolean)
                If value Then mAttributes.Add(index) Else mAttributes.Remove(index)
            End Set
        End Property
    End Class

    Public Class SAFFields
        Implements ISAFFields

        Public ReadOnly Items As New List(Of ISAFField)

        Public Sub Clear() Implements ISAFFields.Clear
            Items.Clear()
        End Sub

        Public Function newField() As ISAFField Implements ISAFFields.newField
            Return New SAFField
        End Function

        Public Sub Add(ByVal field As ISAFField) Implements ISAFFields.Add
            Items.Add(field)
        End Sub

        Public Function Find(ByVal name As String) As ISAFField
            Return Items.Find(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    ''' <summary>
    ''' The generic data object: the fields defined on it, and the rows that Init loads from Query,
    ''' Filter and Order. Update writes through SAFSQLLayer or else the query's table.
    ''' </summary>
    Public Class SAFDataObject
        Implements ISAFObject

        Private ReadOnly mServer As SAFServer
        Private ReadOnly mName As String
        Private mFields As New SAFFields
        Private ReadOnly mAttributes As New Dictionary(Of ISAFObjectAttributeEnum, Object)
        Private ReadOnly mLinks As New Dictionary(Of String, KeyValuePair(Of Object, ISAFObject))(StringComparer.OrdinalIgnoreCase)
        Private mRows As New List(Of Dictionary(Of String, Object))
        Private mPos As Integer
        Private mInsert As Boolean
        Private mEdit As Boolean
        ' The current row as it was before the edit, and the position before AddNew.
        Private mSaved As Dictionary(Of String, Object)
        Private mPosBefore As Integer

        Public Sub New(ByVal server As SAFServer, ByVal name As String)
            mServer = server
            mName = name
        End Sub

        Public Property Query As String = "" Implements ISAFObject.Query
        Public Property Filter As String = "" Implements ISAFObject.Filter
        Public Property Order As String = "" Implements ISAFObject.Order
        Public Property Tag As Object Implements ISAFObject.Tag
        Public Property SAFConnect As ISAFConnect Implements ISAFObject.SAFConnect
        Public Property Parent As ISAFObject Implements ISAFObject.Parent
        Public ReadOnly Property LinkProperty As ISAFProperty = New SAFProperty Implements ISAFObject.LinkProperty

        Public ReadOnly Property SAFType As String Implements ISAFObject.SAFType
            Get
                Return If(mName = "" AndAlso Parent IsNot Nothing, Parent.SAFType, mName)
            End Get
        End Property

        Public ReadOnly Property Fields As ISAFFields Implements ISAFObject.Fields
            Get
                Return mFields
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean Implements ISAFObject.IsValid
            Get
                Return True
            End Get
        End Property

        Public Function Init() As Boolean Implements ISAFObject.Init
            Dim sql = SAFConnection.Rewrite(Query)
            If Filter <> "" OrElse Order <> "" Then
                sql = "SELECT * FROM (" & sql & ") AS Q" & If(Filter <> "", " WHERE " & Filter, "") & If(Order <> "", " ORDER BY " & Order, "")
            End If
            mRows = Db.Query(sql)
            mPos = 0
            mInsert = False
            mEdit = False
            Return True
        End Function

        Public Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
            Return Init()
        End Function

        Private ReadOnly Property Db As SAFConnection
            Get
                Return mServer.Connection
            End Get
        End Property

        ''' <summary>
        ''' A dotted name A.B reads field B of link A; a field of type SAFObject reads as its linked
        ''' object; a stored NULL reads as the empty value of a defined field's type.
        ''' </summary>
        Public Property Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
            Get
                If TypeOf Attributes(ISAFObjectAttributeEnum.SAFPropertyBag) Is ISAFObject Then
                    Return CType(Attributes(ISAFObjectAttributeEnum.SAFPropertyBag), ISAFObject).Field(pIndex)
                End If
                Dim dot = pIndex.IndexOf("."c)
                If dot > 0 Then Return CType(Field(pIndex.Substring(0, dot)), ISAFObject).Field(pIndex.Substring(dot + 1))
                Dim definition = mFields.Find(pIndex)
                If definition IsNot Nothing AndAlso definition.FType = SAFDataType.SAFObject Then Return Linked(definition)
                Dim value As Object = Nothing
                If Not (EOF OrElse BOF) Then mRows(mPos).TryGetValue(pIndex, value)
                Return If(definition Is Nothing, value, Typed(definition.FType, value))
            End Get
            Set(ByVal value As Object)
                If EOF OrElse BOF Then Throw New InvalidOperationException("There is no current record.")
                If Not (mInsert OrElse mEdit) Then
                    mSaved = New Dictionary(Of String, Object)(mRows(mPos), StringComparer.OrdinalIgnoreCase)
                    mEdit = True
                End If
                Dim definition = mFields.Find(pIndex)
                mRows(mPos)(pIndex) = If(definition Is Nothing, value, Typed(definition.FType, value))
            End Set
        End Property

        ''' <summary>LinkObject opened with LinkQuery, kept while this record's value stays.</summary>
        Private Function Linked(ByVal definition As ISAFField) As ISAFObject
            Dim key = Field(CStr(definition.LinkProperty.Value))
            Dim link As KeyValuePair(Of Object, ISAFObject) = Nothing
            If Not mLinks.TryGetValue(definition.Name, link) OrElse Not Equals(link.Key, key) Then
                link = New KeyValuePair(Of Object, ISAFObject)(key, mServer.InitObject(definition.LinkObject, "", definition.LinkQuery.Replace("<?>", CStr(key))))
                mLinks(definition.Name) = link
            End If
            Return link.Value
        End Function

        Private Shared Function Typed(ByVal type As SAFDataType, ByVal value As Object) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then
                Select Case type
                    Case SAFDataType.SAFDate, SAFDataType.SAFObject : Return Nothing
                    Case SAFDataType.SAFText, SAFDataType.SAFLongText, SAFDataType.SAFGUID : Return ""
                End Select
                value = 0
            End If
            Select Case type
                Case SAFDataType.SAFBoolean : Return CBool(value)
                Case SAFDataType.SAFInt, SAFDataType.SAFInteger, SAFDataType.SAFLong : Return CInt(value)
                Case SAFDataType.SAFFloat, SAFDataType.SAFDouble : Return CDbl(value)
                Case SAFDataType.SAFCurrency : Return CDec(value)
                Case SAFDataType.SAFDate : Return CDate(value)
                Case SAFDataType.SAFObject : Return value
                Case Else : Return CStr(value)
            End Select
        End Function

        Public Property Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
            Get
                Select Case index
                    Case ISAFObjectAttributeEnum.SAFIsInsert : Return mInsert
                    Case ISAFObjectAttributeEnum.SAFEditMode : Return mInsert OrElse mEdit
                    Case Else : Return If(mAttributes.ContainsKey(index), mAttributes(index), Nothing)
                End Select
            End Get
            Set(ByVal value As Object)
                mAttributes(index) = value
            End Set
        End Property

        ''' <summary>A new record: each field gets its DefaultValue or the empty value of its type.</summary>
        Public Function AddNew() As Boolean Implements ISAFObject.AddNew
            Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each definition In mFields.Items
                If definition.FType <> SAFDataType.SAFObject Then row(definition.Name) = Typed(definition.FType, definition.DefaultValue)
            Next
            mRows.Add(row)
            mPosBefore = mPos
            mPos = mRows.Count - 1
            mInsert = True
            mEdit = False
            Return True
        End Function

        Public Function CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
            If mInsert Then
                mRows.RemoveAt(mPos)
                mPos = mPosBefore
            ElseIf mEdit Then
                mRows(mPos) = mSaved
            End If
            mInsert = False
            mEdit = False
            Return True
        End Function

        ''' <summary>
        ''' Inserts or updates the current record. Through SAFSQLLayer (main table joined to a second
        ''' one) the joined row is written first, and on insert its new ID becomes the main table's
        ''' key; otherwise the query's table is written, keyed by ID.
        ''' </summary>
        Public Function Update() As Boolean Implements ISAFObject.Update
            If Not (mInsert OrElse mEdit) Then Return True
            Dim row = mRows(mPos)
            Dim join = Layer()
            If join.Success Then
                row("ID") = Save(join.Groups(2).Value, join.Groups(4).Value, row("ID"))
                row(join.Groups(3).Value) = row("ID")
                Save(join.Groups(1).Value, join.Groups(3).Value, row("ID"), keyGiven:=True)
            Else
                row("ID") = Save(MainTable(), "ID", row("ID"))
            End If
            mInsert = False
            mEdit = False
            Return True
        End Function

        ''' <summary>
        ''' Writes the columns that the table has, with values as parameters. An insert leaves the
        ''' key to the table unless keyGiven; either way the row's key is returned.
        ''' </summary>
        Private Function Save(ByVal table As String, ByVal key As String, ByVal keyValue As Object, Optional ByVal keyGiven As Boolean = False) As Object
            Dim row = mRows(mPos)
            Dim columns = Db.Query("SELECT name FROM pragma_table_info(@p0)", table).
                Select(Function(c) CStr(c("name"))).
                Where(Function(c) row.ContainsKey(c) AndAlso (keyGiven OrElse Not c.Equals(key, StringComparison.OrdinalIgnoreCase))).ToList()
            Dim values = columns.Select(Function(c) Stored(c, row(c))).ToList()
            If mInsert Then
                Db.Run("INSERT INTO " & table & " (" & String.Join(", ", columns) & ") VALUES (" &
                    String.Join(", ", columns.Select(Function(c, i) "@p" & i)) & ")", values.ToArray())
                Return If(keyGiven, keyValue, CInt(Db.Query("SELECT last_insert_rowid() AS ID")(0)("ID")))
            End If
            values.Add(keyValue)
            Db.Run("UPDATE " & table & " SET " & String.Join(", ", columns.Select(Function(c, i) c & "=@p" & i)) &
                " WHERE " & key & "=@p" & columns.Count, values.ToArray())
            Return keyValue
        End Function

        ''' <summary>The empty value (0, or "" for text) of a field defined SAFNullable is stored as NULL.</summary>
        Private Function Stored(ByVal name As String, ByVal value As Object) As Object
            Dim definition = mFields.Find(name)
            If definition IsNot Nothing AndAlso definition.Attributes(ISAFFieldAttributeEnum.SAFNullable) AndAlso
                Equals(Typed(definition.FType, value), Typed(definition.FType, Nothing)) Then Return Nothing
            Return value
        End Function

        ''' <summary>SAFSQLLayer as main table (1) and its key (3) joined to a table (2) on its key (4).</summary>
        Private Function Layer() As Match
            Return Regex.Match(CStr(Attributes(ISAFObjectAttributeEnum.SAFSQLLayer)) & "", "FROM\s+(\w+)\s+INNER\s+JOIN\s+(\w+)\s+ON\s+\w+\.(\w+)\s*=\s*\w+\.(\w+)", RegexOptions.IgnoreCase)
        End Function

        Private Function MainTable() As String
            Dim table = CStr(Attributes(ISAFObjectAttributeEnum.SAFMainTableName)) & ""
            Return If(table <> "", table, Regex.Match(Query, "FROM\s+(\w+)", RegexOptions.IgnoreCase).Groups(1).Value)
        End Function

        Public Function Delete() As Boolean Implements ISAFObject.Delete
            Dim id = Field("ID")
            Dim join = Layer()
            If join.Success Then
                Db.Run("DELETE FROM " & join.Groups(1).Value & " WHERE " & join.Groups(3).Value & "=@p0", id)
                Db.Run("DELETE FROM " & join.Groups(2).Value & " WHERE " & join.Groups(4).Value & "=@p0", id)
            Else
                Db.Run("DELETE FROM " & MainTable() & " WHERE ID=@p0", id)
            End If
            mRows.RemoveAt(mPos)
            mInsert = False
            mEdit = False
            Return True
        End Function

        ''' <summary>Host business objects: the call is recorded and returns True.</summary>
        Public Function Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
            Return mServer.Record(SAFType, name, params)
        End Function

        Public ReadOnly Property Count As Integer Implements ISAFObject.Count
            Get
                Return mRows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean Implements ISAFObject.BOF
            Get
                Return mPos < 0 OrElse mRows.Count = 0
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean Implements ISAFObject.EOF
            Get
                Return mPos >= mRows.Count
            End Get
        End Property

        Public Property Bookmark As Object Implements ISAFObject.Bookmark
            Get
                Return mPos
            End Get
            Set(ByVal value As Object)
                mPos = CInt(value)
            End Set
        End Property

        Public Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
            mPos = Math.Max(-1, Math.Min(mRows.Count, If(start Is Nothing, mPos, CInt(start)) + off))
            Return Not (EOF OrElse BOF)
        End Function

        Public Function FirstRec() As Boolean Implements ISAFObject.FirstRec
            Return Move(0, 0)
        End Function

        Public Function LastRec() As Boolean Implements ISAFObject.LastRec
            Return Move(0, Math.Max(0, mRows.Count - 1))
        End Function

        Public Function NextRec() As Boolean Implements ISAFObject.NextRec
            Return Move(1)
        End Function

        Public Function PrevRec() As Boolean Implements ISAFObject.PrevRec
            Return Move(-1)
        End Function

        ''' <summary>Finds "Field=Value" from the current record on; False leaves it past the end.</summary>
        Public Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindForward) As Boolean Implements ISAFObject.Find
            Dim parts = vFind.Split("="c, 2)
            Dim stepBy = If(direction = SAFFindDirectionEnum.SAFFindForward, 1, -1)
            While Not (EOF OrElse BOF)
                If String.Equals(CStr(Field(parts(0).Trim())), parts(1).Trim().Trim("'"c), StringComparison.OrdinalIgnoreCase) Then Return True
                Move(stepBy)
            End While
            Return False
        End Function

        Public Function ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
            mFields = CType(newFields, SAFFields)
            Return True
        End Function

        ''' <summary>
        ''' The values as (field, row), from start (a bookmark) or the current record; the fields are
        ''' a name, an array of names, or else the defined fields or the row's columns.
        ''' </summary>
        Public Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
            If start IsNot Nothing Then Bookmark = start
            Dim names As IList(Of String)
            If TypeOf fields Is String Then
                names = {CStr(fields)}
            ElseIf fields IsNot Nothing Then
                names = CType(fields, IEnumerable).Cast(Of Object)().Select(Function(n) CStr(n)).ToList()
            ElseIf mFields.Items.Count > 0 Then
                names = mFields.Items.Where(Function(f) f.FType <> SAFDataType.SAFObject).Select(Function(f) f.Name).ToList()
            Else
                names = If(EOF OrElse BOF, New List(Of String), mRows(mPos).Keys.ToList())
            End If
            Dim taken = If(EOF OrElse BOF, 0, mRows.Count - mPos)
            If rows >= 0 Then taken = Math.Min(rows, taken)
            Dim values(names.Count - 1, taken - 1) As Object
            For r = 0 To taken - 1
                For c = 0 To names.Count - 1
                    values(c, r) = Field(names(c))
                Next
                mPos += 1
            Next
            Return values
        End Function

    End Class

    ''' <summary>
    ''' The user's side: MsgBox writes the text and, for a Yes/No style (4 or 260), reads the answer
    ''' (y or yes means Yes); Notify writes the progress line.
    ''' </summary>
    Public Class ConsoleCallback
        Implements ISAFCallback

        Private ReadOnly mAnswers As TextReader
        Private ReadOnly mOutput As TextWriter

        Public Sub New(Optional ByVal answers As TextReader = Nothing, Optional ByVal output As TextWriter = Nothing)
            mAnswers = If(answers, Console.In)
            mOutput = If(output, Console.Out)
        End Sub

        Public Function MsgBox(ByVal userID As Integer, ByVal text As String, Optional ByVal style As SAFMsgBoxStyle = 0, Optional ByVal title As String = "") As SAFMsgBoxResult Implements ISAFCallback.MsgBox
            mOutput.WriteLine(text)
            If (style And &HFF) <> SAFMsgBoxStyle.SAFQuestionYesNo Then Return SAFMsgBoxResult.SAFResultOK
            mOutput.Write("[y/n] ")
            Dim answer = If(mAnswers.ReadLine(), "").Trim().ToLowerInvariant()
            Return If(answer = "y" OrElse answer = "yes", SAFMsgBoxResult.SAFResultYes, SAFMsgBoxResult.SAFResultNo)
        End Function

        Public Sub Notify(ByVal id As Integer, ByVal kind As enuSAFNotifies, Optional ByVal text As String = "", Optional ByVal value As Integer = 0) Implements ISAFCallback.Notify
            mOutput.WriteLine("Notify " & id & " " & kind.ToString() & If(text <> "", " " & text, "") & If(value <> 0, " " & value, ""))
        End Sub
    End Class

End Namespace
