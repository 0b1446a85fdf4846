' A form for working with a SQL Server database by hand: it opens a connection from a typed
' connection string, runs typed SQL, shows query results in a grid and writes grid edits back. The
' connection, adapter and table are form fields shared by all handlers. Connect must succeed
' first, since only then are the other buttons enabled. Update works on the table and select
' command that the last query through Exec left in the adapter.
Imports System.Data.SqlClient

Public Class Form1

    Dim SqlCon As New SqlConnection
    Dim SAdapter As New SqlDataAdapter
    Dim SDtable As New DataTable

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        Try
            SqlCon.ConnectionString = txtConString.Text
            SqlCon.Open()
        Catch ex As ArgumentException
            txtList.Text = ex.Message
            Exit Sub
        Catch ex As InvalidOperationException
            txtList.Text = ex.Message
            Exit Sub
        Catch ex As SqlException
            txtList.Text = ex.Message
            Exit Sub
        End Try

        txtList.Text = "接続しました" & vbCrLf
        btnConnect.Enabled = False
        btnExec.Enabled = True
        btnClose.Enabled = True
        btnUpdate.Enabled = True

    End Sub

    Private Sub btnExec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExec.Click
        Dim mCmd As SqlCommand
        mCmd = New SqlCommand(Trim(txtSQL.Text), SqlCon)
        Dim SC As SqlCommandBuilder

        ' The test is a case-insensitive substring match anywhere in the text, so "update t set x
        ' = (select 1)" also goes to Fill rather than ExecuteNonQuery.
        If InStr(UCase(Trim(txtSQL.Text)), "SELECT") > 0 Then

            Dim i As Integer
            txtKList.Text = ""
            ' Mono's grid takes up new rows and columns only when bound anew, after BindingSource1
            ' holds the result.
            DataGridView1.DataSource = Nothing

            If chkKey.Checked Then
                SAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            End If

            SAdapter.SelectCommand = mCmd
            ' Tying a builder to the adapter lets Update derive insert, update and delete commands
            ' from this select.
            SC = New SqlCommandBuilder(SAdapter)

            ' A new table, so no columns or key of an earlier query stay; Fill adds this one's.
            SDtable = New DataTable

            Try
                SAdapter.Fill(SDtable)
            Catch ex As SqlException
                txtList.Text = ex.Message
                Exit Sub
            End Try

            BindingSource1.DataSource = SDtable
            DataGridView1.DataSource = BindingSource1

            DataGridView1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader)

            txtList.Text = "結果を取得しました" & vbCrLf

            If chkKey.Checked Then

                Dim Keys() As DataColumn
                Keys = SDtable.PrimaryKey()

                ' With no key columns, GetUpperBound(0) is -1 and the loop does not run, leaving
                ' txtKList empty.
                For i = 0 To Keys.GetUpperBound(0)
                    txtKList.Text = txtKList.Text & Keys(i).ColumnName & vbCrLf
                Next
            End If


        Else
            Try
                mCmd.ExecuteNonQuery()
                txtList.Text = "更新しました" & vbCrLf
            Catch ex As SqlException
                txtList.Text = ex.Message
                Exit Sub
            End Try
        End If

    End Sub
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Try
            ' Ends the edit the grid leaves open on the row last typed in, so Update sees it.
            BindingSource1.EndEdit()
            ' Writes back only the rows of SDtable that were added, changed or deleted since Fill.
            SAdapter.Update(SDtable)
            txtList.Text = "更新しました" & vbCrLf
        Catch ex As SqlException
            txtList.Text = ex.Message
        Catch ex As InvalidOperationException
            txtList.Text = ex.Message
        Catch ex As DataException
            txtList.Text = ex.Message
        End Try

    End Sub
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        SqlCon.Close()
        txtList.Text = "切断しました" & vbCrLf

        ' Returns the buttons to the state that allows only a new connection.
        btnConnect.Enabled = True
        btnExec.Enabled = False
        btnClose.Enabled = False
        btnUpdate.Enabled = False
    End Sub


End Class
