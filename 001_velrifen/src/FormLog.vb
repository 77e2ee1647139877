' Shows the rows of tbl_log in a grid and lets the user delete them from both the table and the
' grid. On load, one query sorted newest first fills recordsetlog, and
' FillDataGridViewWithRecordset copies it into DataGridView1 as text columns. Each delete button
' walks grid rows and passes each one to DeleteEntry, which issues the DELETE, and then removes
' that row from the grid. Resize keeps the grid and the controls below it tied to the form's
' bottom edge.
Imports System.Windows.Forms

Public Class FormLog

    ''' <summary>
    ''' Holds the result of the log query; it is read only during load to fill the grid.
    ''' </summary>
    Dim recordsetlog As ADODB.Recordset

    Private Sub FormLog_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim SQLString As String

        Try
            ' Column order matters: later code reads id from column 0 and sdate from column 1.
            SQLString = "select id, sdate, styp, stext, stechnical from tbl_log order by sdate DESC"
            recordsetlog = DBLayer.execute_Query(SQLString)

            ' Trimming is on, so values reach the grid without surrounding spaces.
            FillDataGridViewWithRecordset(DataGridView1, recordsetlog, True)

        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try

    End Sub

    Private Sub DataGridView1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick

    End Sub

    Private Sub DeleteEntry(row As DataGridViewRow)

        Dim sqlstring As String
        Dim id As Long
        ' Column 0 holds the id. If the cell is blank or not numeric, the method returns and no
        ' DELETE is sent, so only a parsed Long is ever placed into the SQL text.
        If Not Long.TryParse(Convert.ToString(row.Cells(0).Value), id) Then Exit Sub
        sqlstring = "DELETE FROM tbl_log WHERE id = " & id & ";"
        DBLayer.execute_Command(sqlstring)


    End Sub

    Private Sub ButtonEintraglöschen_Click(sender As Object, e As EventArgs) Handles ButtonEintraglöschen.Click

        ' Steps through the selected rows from the last index down, deleting each one from the
        ' table and then from the grid.
        For i As Integer = DataGridView1.SelectedRows.Count - 1 To 0 Step -1
            DeleteEntry(DataGridView1.SelectedRows(i))
            DataGridView1.Rows.RemoveAt(DataGridView1.SelectedRows(i).Index)
        Next

    End Sub

    Private Sub ButtonEinträgeLetzteWoche_Click(sender As Object, e As EventArgs) Handles ButtonEinträgeLetzteWoche.Click

        Dim woche As TimeSpan
        Dim entryDate As Date

        Try
            ' An entry counts as old only when its age is strictly greater than seven days. For
            ' example, an entry eight days old is deleted, while one exactly seven days old is
            ' kept.
            woche = New TimeSpan(7, 0, 0, 0)

            ' Runs backwards so that RemoveAt(i) only shifts rows that have already been visited.
            For i As Integer = DataGridView1.RowCount - 1 To 0 Step -1
                ' Column 1 is sdate. A value that CDate cannot convert throws, which ends the loop
                ' and shows the message box.
                entryDate = CDate(DataGridView1.Item(1, i).Value)
                If Now.Subtract(entryDate) > woche Then
                    DeleteEntry(DataGridView1.Rows(i))
                    DataGridView1.Rows.RemoveAt(i)
                End If
            Next
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try
    End Sub

    Private Sub ButtonEinträgeBestimmteZeit_Click(sender As Object, e As EventArgs) Handles ButtonEinträgeBestimmteZeit.Click

        Dim woche As TimeSpan
        Dim entryDate As Date

        Try
            ' The span comes from the text box. For example, 30 gives a 30-day span, so an entry
            ' 31 days old is deleted. Text that is not a number makes Integer.Parse throw before
            ' any row is touched.
            woche = New TimeSpan(Integer.Parse(TextBoxAnzahlTage.Text), 0, 0, 0)

            For i As Integer = DataGridView1.RowCount - 1 To 0 Step -1
                entryDate = CDate(DataGridView1.Item(1, i).Value)
                If Now.Subtract(entryDate) > woche Then
                    DeleteEntry(DataGridView1.Rows(i))
                    DataGridView1.Rows.RemoveAt(i)
                End If
            Next
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try
    End Sub

    Private Sub ButtonAlleEinträgeLöschen_Click(sender As Object, e As EventArgs) Handles ButtonAlleEinträgeLöschen.Click

        ' Sends one DELETE per grid row, starting from the last row.
        For i As Integer = DataGridView1.Rows.Count - 1 To 0 Step -1
            DeleteEntry(DataGridView1.Rows(i))
            DataGridView1.Rows.RemoveAt(i)
        Next

    End Sub

    Private Sub ButtonSchließen_Click(sender As Object, e As EventArgs) Handles ButtonSchließen.Click
        Me.Close()
    End Sub

    Private Sub FormLog_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize

        If Not IsNothing(DataGridView1) Then

            ' Only heights and vertical positions follow the form's height; widths and x positions
            ' stay fixed.
            DataGridView1.Size = New System.Drawing.Size(DataGridView1.Size.Width, Me.Size.Height - 113)

            ButtonEintraglöschen.Location = New System.Drawing.Point(12, Me.Size.Height - 107)
            ButtonEinträgeLetzteWoche.Location = New System.Drawing.Point(121, Me.Size.Height - 107)
            ButtonEinträgeBestimmteZeit.Location = New System.Drawing.Point(230, Me.Size.Height - 107)
            ButtonAlleEinträgeLöschen.Location = New System.Drawing.Point(363, Me.Size.Height - 107)

            LabelAnzahlTage.Location = New System.Drawing.Point(227, Me.Size.Height - 67)
            TextBoxAnzahlTage.Location = New System.Drawing.Point(321, Me.Size.Height - 70)
            ButtonSchließen.Location = New System.Drawing.Point(363, Me.Size.Height - 70)

        End If

    End Sub

    Sub FillDataGridViewWithRecordset(ByRef gridview As DataGridView,
                                  ByVal record As ADODB.Recordset,
                                  Optional ByVal dotrim As Boolean = True)
        Dim counter As Integer
        Dim countrows As Integer


        Dim fieldcounter As Integer = record.Fields.Count

        gridview.Columns.Clear()
        gridview.Rows.Clear()


        counter = 0
        ' Rewinds the recordset so that counting starts at its first record.
        record.MoveFirst()

        ' zunächst die Anzahl der Zeilen feststellen:
        Do While Not record.EOF
            ' Counts rows by stepping to EOF. An error while moving ends the count early, keeping
            ' the rows seen so far.
            Try
                counter = counter + 1
                record.MoveNext()
            Catch ex As Exception
                Exit Do
            End Try
        Loop

        countrows = counter
        fieldcounter = record.Fields.Count

        ' füllen der Spalten

        For i = 0 To fieldcounter - 1
            ' Creates one text column per field, using the trimmed field name as both header and
            ' column name.
            Dim masterColumn As New DataGridViewTextBoxColumn()
            masterColumn.HeaderText = Trim(record.Fields(i).Name)
            masterColumn.Name = Trim(record.Fields(i).Name)
            gridview.Columns.Add(masterColumn)
        Next

        ' Setting RowCount creates all the empty rows at once; the loops below fill them by
        ' position.
        gridview.RowCount = countrows

        ' daten befüllen
        record.MoveFirst()

        ' After rewinding, records are read in the same order they were counted, so grid row i
        ' receives record i. Each value is converted with ToString and is trimmed only in this
        ' branch.
        If dotrim Then

            For i = 0 To countrows - 1
                For j = 0 To fieldcounter - 1
                    gridview.Item(j, i).Value = Trim(record.Fields(j).Value.ToString)
                Next
                record.MoveNext()
            Next
        Else
            For i = 0 To countrows - 1
                For j = 0 To fieldcounter - 1
                    gridview.Item(j, i).Value = record.Fields(j).Value.ToString
                Next
                record.MoveNext()
            Next

        End If

    End Sub

End Class
