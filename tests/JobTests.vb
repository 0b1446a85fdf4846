' One test for each job of Form1, driven as a user does, against the SQL Server stand-in.
Public Class JobTests

    Shared ReadOnly Port As Integer = SqlServerStandIn.TdsServer.Start(0, Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName)

    <Fact>
    Sub StartShowsTheReferenceSql()
        Dim others As Form() = Application.OpenForms.Cast(Of Form).ToArray()
        Dim run As New Thread(Sub() GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}}))
        run.Start()
        Dim form As Form = Nothing
        For i As Integer = 1 To 100
            Thread.Sleep(100)
            form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = "Client" AndAlso Not others.Contains(f))
            If form IsNot Nothing Then Exit For
        Next
        Assert.StartsWith("CREATE TABLE table1", form.Controls("txtSList").Text)
        form.Invoke(New Action(AddressOf form.Close))
        run.Join()
    End Sub

    <Fact>
    Sub ConnectEnablesTheButtons()
        Dim form As Form1 = Connect("connect")
        Assert.Equal("接続しました" & vbCrLf, form.Controls("txtList").Text)
        Assert.Equal({False, True, True, True}, Enabled(form))
        ' No server on the port, a misspelt keyword, no string: the error shows, Connect stays enabled.
        For Each conString As String In {"Server=localhost,1;Connect Timeout=1", "Sever=localhost", ""}
            form = New Form1
            form.Show()
            form.Controls("txtConString").Text = conString
            Click(form, "btnConnect")
            Assert.NotEqual("", form.Controls("txtList").Text)
            Assert.Equal({True, False, False, False}, Enabled(form))
        Next
    End Sub

    <Fact>
    Sub StatementsRunAndErrorsShowTheServerText()
        Dim form As Form1 = Connect("statement")
        CreateTable(form)
        Exec(form, "INSERT INTO nosuch VALUES (1)")
        Assert.Contains("no such table: nosuch", form.Controls("txtList").Text)
    End Sub

    <Fact>
    Sub QueryFillsTheGridAndListsTheKey()
        Dim form As Form1 = Connect("query")
        CreateTable(form)
        Exec(form, CType(form.Controls("txtSList"), TextBox).Lines(3))
        Assert.Equal("結果を取得しました" & vbCrLf, form.Controls("txtList").Text)
        Assert.Equal({"1 abc", "2 def"}, Rows(form))
        Assert.Equal("id" & vbCrLf, form.Controls("txtKList").Text)
        ' A table without a key after one with it: the result has only its own columns.
        Exec(form, "CREATE TABLE nokey (name nvarchar(50))")
        Exec(form, "INSERT INTO nokey (name) VALUES ('ghi')")
        Exec(form, "SELECT * FROM nokey")
        Assert.Equal(1, CType(form.Controls("DataGridView1"), DataGridView).ColumnCount)
        CType(form.Controls("chkKey"), CheckBox).Checked = False
        Exec(form, "SELECT * FROM table1")
        Assert.Equal("", form.Controls("txtKList").Text)
        Exec(form, "SELECT * FROM nosuch")
        Assert.Contains("no such table: nosuch", form.Controls("txtList").Text)
    End Sub

    <Fact>
    Sub UpdateWritesBackGridEdits()
        Dim form As Form1 = Connect("update")
        CreateTable(form)
        Exec(form, "SELECT * FROM table1")
        Dim grid As DataGridView = form.Controls("DataGridView1")
        ' Mono's grid fails at adding rows by hand and its Rows.RemoveAt keeps the data row, so
        ' these go through the grid's binding, as its own add and delete do.
        Dim binding As BindingSource = grid.DataSource
        binding.RemoveAt(1)
        Dim added As DataRowView = binding.AddNew()
        added("id") = 3
        added("name") = "ghi"
        added.EndEdit()
        ' A cell typed in, as the grid leaves it when 更新 is clicked: its row's edit still open.
        Dim first As DataRowView = binding(0)
        first.BeginEdit()
        first("name") = "xyz"
        Click(form, "btnUpdate")
        Assert.Equal("更新しました" & vbCrLf, form.Controls("txtList").Text)
        Exec(form, "SELECT * FROM table1")
        Assert.Equal({"1 xyz", "3 ghi"}, Rows(form))
        ' Without key columns the builder cannot make the UPDATE: its error shows.
        Exec(form, "SELECT name FROM table1")
        grid.Rows(0).Cells(0).Value = "abc"
        Click(form, "btnUpdate")
        Assert.Contains("key", form.Controls("txtList").Text)
        ' An id that is there already: the table's error shows.
        Exec(form, "SELECT * FROM table1")
        first = binding(0)
        first.BeginEdit()
        first("id") = 3
        Click(form, "btnUpdate")
        Assert.Contains("unique", form.Controls("txtList").Text)
    End Sub

    <Fact>
    Sub DisconnectResetsTheButtons()
        Dim form As Form1 = Connect("disconnect")
        Click(form, "btnClose")
        Assert.Equal("切断しました" & vbCrLf, form.Controls("txtList").Text)
        Assert.Equal({True, False, False, False}, Enabled(form))
    End Sub

    ' Shows Form1 and connects it to a database of the test's own on the stand-in.
    Private Function Connect(ByVal database As String) As Form1
        Dim form As New Form1
        form.Show()
        form.Controls("txtConString").Text = "Server=localhost," & Port & ";Database=" & database & ";user id=sa;password=pass"
        Click(form, "btnConnect")
        Return form
    End Function

    ' Runs the reference SQL's first three lines, CREATE TABLE and two INSERTs.
    Private Sub CreateTable(ByVal form As Form1)
        For Each sql As String In CType(form.Controls("txtSList"), TextBox).Lines.Take(3)
            Exec(form, sql)
            Assert.Equal("更新しました" & vbCrLf, form.Controls("txtList").Text)
        Next
    End Sub

    Private Sub Exec(ByVal form As Form1, ByVal sql As String)
        form.Controls("txtSQL").Text = sql
        Click(form, "btnExec")
    End Sub

    Private Sub Click(ByVal form As Form1, ByVal button As String)
        CType(form.Controls(button), Button).PerformClick()
    End Sub

    Private Function Enabled(ByVal form As Form1) As Boolean()
        Return {"btnConnect", "btnExec", "btnClose", "btnUpdate"}.Select(Function(b) form.Controls(b).Enabled).ToArray()
    End Function

    ' The grid's rows as "id name", without the row for new entries.
    Private Function Rows(ByVal form As Form1) As String()
        Dim grid As DataGridView = form.Controls("DataGridView1")
        Return grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) $"{r.Cells(0).Value} {r.Cells(1).Value}").ToArray()
    End Function

End Class
