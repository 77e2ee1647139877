' Loads rows from an OLE DB source into the GridParameter grid, using the SQL held in a hidden
' text box, and writes edits back through a command builder. On load, CreateConnection is called
' only to test whether database access is enabled. Reload then fills a new DataSet, stores its
' table in the shared field and binds the grid to that table's DefaultView. Save sends only
' pending changes, using an adapter built from the same SQL text. F12 reveals the SQL box and lets
' the user add rows, and F11 swaps in another query. The title-bar buttons minimize, maximize with
' saved bounds, restore or close the window.
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media


''' <summary>
''' Grid editor for the rows returned by the query in txtSQL. The loaded table is shared so other
''' code can read it through ParameterTable.
''' </summary>
Public Class Parameters

    '---------------
    ' CLASS Level
    '---------------
    Private adapter2 As System.Data.OleDb.OleDbDataAdapter = New OleDbDataAdapter
    Private dataSet2 As System.Data.DataSet = New DataSet
    ''' <summary>
    ''' Replaced on every Reload, so ParameterTable returns the last table loaded by any Parameters
    ''' window. It is Nothing until the first load.
    ''' </summary>
    Public Shared table_parameter As System.Data.DataTable


    ''' <summary>
    ''' Bounds saved by Button4 before maximizing and put back by Button2; they hold 0 until Button4
    ''' has run once.
    ''' </summary>
    Dim rLeft As Double
    Dim rTop As Double
    Dim rWidth As Double
    Dim rHeight As Double

    ''' <summary>
    ''' GetTemplateChild gives Nothing when the template has no PART_TitleBar, so the white brush is
    ''' applied only if that part exists and ShowTitleBar is True.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        Dim ctrl As UIElement = CType(GetTemplateChild("PART_TitleBar"), UIElement)
        If ShowTitleBar = True Then
            If Not ctrl Is Nothing Then
                ctrl.SetValue(Panel.BackgroundProperty, New SolidColorBrush(Colors.White))
            End If
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button1.Click
        WindowState = WindowState.Minimized
    End Sub

    ''' <summary>
    ''' Switches to Normal, reapplies the bounds saved by Button4, then swaps the buttons so only
    ''' the maximize button shows again.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button2.Click
        WindowState = WindowState.Normal
        Left = rLeft
        Top = rTop
        Width = rWidth
        Height = rHeight
        Button2.Visibility = Windows.Visibility.Collapsed
        Button4.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button3.Click
        Close()
    End Sub

    ''' <summary>
    ''' ActualWidth and ActualHeight are saved rather than Width and Height, because those can be
    ''' NaN when the size is left automatic.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button4.Click
        rLeft = Left
        rTop = Top
        rWidth = ActualWidth
        rHeight = ActualHeight
        Button4.Visibility = Windows.Visibility.Collapsed
        Button2.Visibility = Windows.Visibility.Visible
        WindowState = WindowState.Maximized
    End Sub

    '---------------------
    'Class Access To QM
    '---------------------
    Public Shared ReadOnly Property ParameterTable() As DataTable
        Get
            Return table_parameter
        End Get

    End Property

    '--------------------------------
    'Class specific Fkts
    '--------------------------------


    Public Shared Function CreateConnection() As OleDbConnection
        ' Returns a new, unopened connection built from LocalSettings.connectionstr, or shows an
        ' error and returns Nothing when enableDB is False.
        Dim connectionStr As String = LocalSettings.connectionstr
        If Not LocalSettings.enableDB Then

            MainWindow.QCMsgBox("Enable DB management", MainWindow.LogTypes.LogTypeError)
            Return Nothing
        Else
            Return New OleDbConnection(connectionStr)
        End If
    End Function


    Private Sub Save_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            ' GetChanges returns Nothing when no row has been added, modified or deleted since the
            ' last load, which is the "No change!" case.
            If Not IsNothing(table_parameter.GetChanges()) Then
                Dim xConn As OleDbConnection = CreateConnection()
                Dim xDA As OleDbDataAdapter = New OleDbDataAdapter
                ' The command builder derives the INSERT, UPDATE and DELETE commands from this
                ' select text. The text must therefore still select the single keyed table the
                ' grid was loaded from, and not the query F11 may have swapped in.
                xDA.SelectCommand = New OleDbCommand(txtSQL.Text, xConn)
                Dim xCB As OleDbCommandBuilder = New OleDbCommandBuilder(xDA)
                ' Update opens and closes a closed connection by itself and returns the number of
                ' rows affected; 0 is reported as an error.
                Dim nrUpdates = xDA.Update(table_parameter)
                xConn.Close()
                If (nrUpdates > 0) Then
                    MainWindow.QCMsgBox("Update successful!")
                Else
                    MainWindow.QCMsgBox("Update Error")
                End If
            Else
                MainWindow.QCMsgBox("No change!")
            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try
    End Sub

    Private Sub Load_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Reruns whatever txtSQL holds now and rebinds the grid. Any failure, including a
            ' disabled database or bad SQL, clears the grid and shows only "Nothing to display".
            GridParameter.ItemsSource = Reload().DefaultView

        Catch ex As Exception
            MainWindow.QCMsgBox("Nothing to display", MainWindow.LogTypes.LogTypInformation)
            GridParameter.ItemsSource = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' A fresh DataSet is used on each call, so the result replaces the shared table instead of
    ''' merging into it. Fill opens and closes the connection itself, and errors propagate to the
    ''' caller.
    ''' </summary>
    Private Function Reload() As DataTable
        Dim xConn As OleDbConnection = CreateConnection()
        Dim xDA As OleDbDataAdapter = New OleDbDataAdapter
        Dim xDs As DataSet = New DataSet
        xDA.SelectCommand = New OleDbCommand(txtSQL.Text, xConn)
        xDA.Fill(xDs, "tbl_parameter")
        table_parameter = xDs.Tables("tbl_parameter")
        xConn.Close()
        Return table_parameter
    End Function

    Private Sub Parameters_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' This connection is used only as the enabled-database check; Reload creates its own.
            Dim xConn As OleDbConnection = CreateConnection()
            txtSQL.Visibility = Windows.Visibility.Collapsed
            ' Default query, hidden until F12 reveals the box.
            txtSQL.Text = "SELECT * from tbl_parameter;"
            ' CreateConnection has already shown the message, so the grid stays empty.
            If IsNothing(xConn) Then
                Exit Sub
            Else
                GridParameter.ItemsSource = Reload().DefaultView
            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try


    End Sub

    Private Sub Quit_Click(sender As Object, e As RoutedEventArgs)
        Close()

    End Sub

    Private Sub DataGridCell_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)


    End Sub

    Private Sub KeyUpTrigger(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        ' F12 clears the columns and turns on auto-generation, so the next load builds columns
        ' from whatever the edited query returns. F11 only changes the text, and the grid changes
        ' only after Load.
        If e.Key = Key.F12 Then
            GridParameter.Columns.Clear()
            txtSQL.Visibility = Windows.Visibility.Visible
            GridParameter.CanUserAddRows = True
            GridParameter.AutoGenerateColumns = True

        ElseIf e.Key = Key.F11 Then
            txtSQL.Text = "SELECT * from stbl_qctypes_values;"
        Else
            Return
        End If

    End Sub
End Class
