' Runs SQL text against one ADODB connection that every caller shares, because cn and all the
' methods are Shared. open_connection creates that connection and falls back to the configured
' local string. execute_Query opens it on first use when cn is still Nothing, while countQuery,
' LookUpQuery and execute_Command expect it to exist already. Inside their Try blocks, errors are
' shown through MainWindow.QCMsgBox and become a return value such as Nothing, False or -2. The
' ReadParameter and ReadQCTypeParameter overloads build on LookUpQuery to read single setting
' values, and each layer adds a default or a fallback lookup.
Imports ADODB

Public Class DBLayer

    ''' <summary>
    ''' Shared, so every DBLayer instance and every shared method uses the same connection, and
    ''' constructing a new DBLayer replaces it.
    ''' </summary>
    Shared cn As ADODB.Connection

    ''' <summary>
    ''' The instance holds no state of its own. The Boolean result of the open is dropped here, so a
    ''' failure shows up only through the message box.
    ''' </summary>
    Public Sub New(ByVal connectionStr As String)
        open_connection(connectionStr)
    End Sub

    Public Shared ReadOnly Property connection As Connection
        Get
            Return cn
        End Get
    End Property

    ''' <summary>
    ''' An empty or Nothing string selects LocalSettings.connectionstr. cn is assigned before Open,
    ''' so after a failed open it holds an unopened Connection rather than Nothing, and the
    ''' IsNothing(cn) checks in other methods won't try to open it again.
    ''' </summary>
    Shared Function open_connection(ByVal connectionStr As String) As Boolean
        Try
            If MainWindow.Nz(connectionStr, "") = "" Then
                connectionStr = LocalSettings.connectionstr
            End If
            cn = New ADODB.Connection
            ' Open the local database.
            cn.Open(connectionStr)
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Closes the connection but leaves cn set, so later IsNothing(cn) checks still see a
    ''' connection and execute_Query won't reopen it.
    ''' </summary>
    Shared Function close_connection() As Boolean
        'diverse verbindungen schließen
        Try
            If cn IsNot Nothing Then
                cn.Close()
            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a '...' SQL literal, turning O'Neil into
    ''' O''Neil. Nothing stays Nothing and concatenates as an empty literal.
    ''' </summary>
    Friend Shared Function SqlQuote(ByVal value As String) As String
        If value Is Nothing Then
            Return Nothing
        End If
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns the recordset for a raw SQL string, or Nothing after showing the error together with
    ''' the SQL, so callers must test the result for Nothing.
    ''' </summary>
    Shared Function execute_Query(ByVal query As String) As ADODB.Recordset
        Dim rs As New ADODB.Recordset
        Dim CMD As ADODB.Command

        Try

            ' The connection is opened with the configured local string only when cn has never
            ' been set.
            If IsNothing(cn) Then
                open_connection("")
            End If

            CMD = New ADODB.Command
            CMD.CommandText = query
            CMD.ActiveConnection = cn
            ' Sets the cursor location on the shared connection object itself, so it remains
            ' client-side for every later command run on cn.
            CMD.ActiveConnection.CursorLocation = CursorLocationEnum.adUseClient
            rs = CMD.Execute()
        Catch ex As Exception

            Dim QString As String
            QString = query
            ' Quote marks are swapped for ° only in the copy shown in the error text; the query
            ' that ran is not changed.
            QString = QString.Replace("'", "°")
            QString = QString.Replace("´", "°")
            MainWindow.QCMsgBox(ex.Message, MainWindow.LogTypes.LogTypeError,
                                "SQL:" & QString & "   Trace:" & ex.StackTrace)
            Return Nothing
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' As execute_Query, with values for the "?" placeholders of query, in order; it also runs
    ''' statements that return no rows. Integer, Date and Boolean values keep their type, any other
    ''' value goes as its text, and Nothing or an unset Date (01/01/0001, which Jet can't store)
    ''' as NULL. On failure it shows the SQL and returns Nothing.
    ''' </summary>
    Shared Function execute_Query(ByVal query As String, ByVal values As Object()) As ADODB.Recordset
        Try
            If IsNothing(cn) Then
                open_connection("")
            End If
            Dim CMD As New ADODB.Command
            CMD.CommandText = query
            CMD.ActiveConnection = cn
            CMD.ActiveConnection.CursorLocation = CursorLocationEnum.adUseClient
            For Each value As Object In values
                Dim type As DataTypeEnum = DataTypeEnum.adVarWChar
                ' Size 1 serves as a placeholder for the fixed-size types; only text values get
                ' their real length.
                Dim size As Integer = 1
                ' Only an exact Integer matches here. Long, Decimal or Double values fall through
                ' to the text branch and are sent as strings.
                If TypeOf value Is Integer Then
                    type = DataTypeEnum.adInteger
                ElseIf TypeOf value Is Boolean Then
                    type = DataTypeEnum.adBoolean
                ElseIf TypeOf value Is Date Then
                    type = DataTypeEnum.adDate
                    If CDate(value) = Nothing Then value = Nothing
                ElseIf value IsNot Nothing Then
                    value = value.ToString
                    ' An empty string still gets size 1. Text longer than 255 characters switches
                    ' to the long type, so a 300-character note goes as adLongVarWChar with size
                    ' 300.
                    size = Math.Max(1, CStr(value).Length)
                    If size > 255 Then type = DataTypeEnum.adLongVarWChar
                End If
                ' Parameters have no names and are bound purely by position, so values must follow
                ' the order of the ? marks. A Nothing value is sent as DBNull.
                CMD.Parameters.Append(CMD.CreateParameter("", type, ParameterDirectionEnum.adParamInput, size, If(value, DBNull.Value)))
            Next
            Return CMD.Execute()
        Catch ex As Exception
            MainWindow.QCMsgBox(ex.Message, MainWindow.LogTypes.LogTypeError,
                                "SQL:" & query.Replace("'", "°") & "   Trace:" & ex.StackTrace)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts rows by opening the whole result with a static client-side cursor, which is what
    ''' makes RecordCount exact instead of -1, and it fetches every row to do so. It uses cn as it
    ''' is, without opening it, and returns -2 on any error so callers can tell a failure from a
    ''' real 0.
    ''' </summary>
    Shared Function countQuery(query As String) As Long

        Dim rs As New ADODB.Recordset
        Dim count As Long
        Try
            rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            rs.CursorType = ADODB.CursorTypeEnum.adOpenStatic
            rs.LockType = ADODB.LockTypeEnum.adLockBatchOptimistic
            rs.Open(query, cn)
            count = rs.RecordCount()
            rs.Close()

        Catch ex As Exception
            MainWindow.QCMsgBox(ex.Message, MainWindow.LogTypes.LogTypeError)
            Return -2
        End Try
        Return count

    End Function

    ''' <summary>
    ''' make a SELECT and give bak the first record field without any logging
    ''' </summary>
    Shared Function LookUpQuery(ByVal query As String, Optional ByVal ExceptionMsg As Boolean = True) As String

        ' With ExceptionMsg False, errors return Nothing without any message. The field value goes
        ' through implicit String conversion, so a numeric max(ID) of 41 comes back as "41".
        Dim rs As New ADODB.Recordset
        Dim result As String
        result = ""
        'auf leere connection prüfen:
        If IsNothing(cn.ConnectionString) Then
            LocalSettings.enableDB = False
            MainWindow.QCMsgBox("ODBC connection string not defined", MainWindow.LogTypes.LogTypeError)
            Return Nothing
        Else
            Try
                rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                rs.CursorType = ADODB.CursorTypeEnum.adOpenStatic
                rs.LockType = ADODB.LockTypeEnum.adLockBatchOptimistic
                rs.Open(query, cn)
                ' Only exactly one row yields a value. Zero rows or several rows return Nothing,
                ' and so does a NULL in the first field.
                If rs.RecordCount = 1 Then
                    rs.MoveFirst()
                    If Not IsDBNull(rs.Fields(0).Value) Then
                        result = rs.Fields(0).Value
                    Else
                        result = Nothing
                    End If
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                If ExceptionMsg Then
                    MainWindow.QCMsgBox(ex.Message, MainWindow.LogTypes.LogTypeError)
                End If
                Return Nothing
            End Try
            Return result
        End If
    End Function

    Shared Function execute_Command(ByVal command As String) As Boolean
        ' The one-argument form always writes the log entry.
        execute_Command = execute_Command(command, True)
    End Function

    Shared Function execute_Command(ByVal command As String, ByVal makeLog As Boolean) As Boolean
        Dim dt As New DataTable
        Dim loggedCommand As String
        Dim CMD As ADODB.Command

        'auf leere connection prüfen:
        If IsNothing(cn) Then
            ' Unlike execute_Query, this method never opens a connection on demand: a missing cn
            ' clears LocalSettings.enableDB and the call fails.
            LocalSettings.enableDB = False
            MainWindow.QCMsgBox("ODBC connection string not defined", MainWindow.LogTypes.LogTypeError)
            Return False
        End If
        Try
            CMD = New ADODB.Command
            CMD.CommandText = command
            CMD.ActiveConnection = cn
            CMD.Execute()
            ' The log entry is written only after Execute succeeds, with quotes shown as °, so a
            ' failed command appears only in the error message.
            loggedCommand = command.Replace("'", "°")
            If makeLog Then MainWindow.LogEntry("SQL command", MainWindow.LogTypes.LogTypInformation, loggedCommand)
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, False)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Both Nothing and an empty stored value count as missing, so a parameter stored as an empty
    ''' string also yields XDefault, as does a parameter with no row.
    ''' </summary>
    Shared Function ReadParameter(ByVal Parameter As String, ByVal XDefault As String) As String

        Dim value As String

        value = ReadParameter(Parameter)

        If MainWindow.Nz(value, "") = "" Then
            Return XDefault
        Else
            Return value
        End If

    End Function

    Shared Function ReadParameter(ByVal Parameter As String) As String

        'connectionstring leer ?
        If IsNothing(cn) Then
            ' Without a connection object this returns Nothing without reporting anything, and the
            ' two-argument overload then returns its default.
            Return Nothing
        End If

        Dim query As String
        Dim result As String
        ' LookUpQuery returns Nothing unless exactly one row has this parameter name.
        query = "select pvalue from tbl_parameter where parameter = '" & SqlQuote(Parameter) & "'"
        result = LookUpQuery(query, True)

        Return result

    End Function

    ''' <summary>
    ''' Falls back only when the questionnaire-type lookup gives Nothing; an empty string from that
    ''' lookup counts as found and is returned instead of pdefault. With read_tbl_parameter True,
    ''' the fallback tries tbl_parameter first and only then pdefault.
    ''' </summary>
    Shared Function ReadQCTypeParameter(ByVal questionnaire As QuestionnaireModel, ByVal Parameter As String, ByVal pdefault As String, ByVal read_tbl_parameter As Boolean) As String
        Dim valueqctype As String

        valueqctype = ReadQCTypeParameter(questionnaire, Parameter)

        If IsNothing(valueqctype) Then

            If read_tbl_parameter Then
                Return ReadParameter(Parameter, pdefault)

            Else
                Return pdefault
            End If

        Else
            Return valueqctype
        End If

    End Function

    ''' <summary>
    ''' Behaves the same as the four-argument form with read_tbl_parameter False.
    ''' </summary>
    Shared Function ReadQCTypeParameter(ByVal questionnaire As QuestionnaireModel, ByVal Parameter As String, ByVal pdefault As String) As String
        Dim valueqctype As String

        valueqctype = ReadQCTypeParameter(questionnaire, Parameter)

        If IsNothing(valueqctype) Then
            Return pdefault
        Else
            Return valueqctype
        End If

    End Function

    Shared Function ReadQCTypeParameter(ByVal questionnaire As QuestionnaireModel, ByVal Parameter As String) As String

        'questionnaire leer ?
        If IsNothing(questionnaire) Then
            Return Nothing
        End If

        'connectionstring leer ?
        If IsNothing(cn) Then
            Return Nothing
        End If

        ' LANGUAGE and QCTYPE are compared by their ToString text with the isocode and qc_type
        ' columns.
        Dim language As String
        language = questionnaire.LANGUAGE.ToString
        Dim qc_type As String
        qc_type = questionnaire.QCTYPE.ToString
        Dim query As String
        Dim result As String

        query = "select pvalue from stbl_qctypes_values where parameter = '" & SqlQuote(Parameter) & "' and isocode = '" & SqlQuote(language) & "' and qc_type = '" & SqlQuote(qc_type) & "'"
        result = LookUpQuery(query, True)

        ' In VB a Nothing string equals "", so this branch runs both when no single row matched
        ' and when the stored value is empty.
        If result = "" Then
            ' If several languages have a row, there is more than one match, and LookUpQuery
            ' returns Nothing.
            query = "select pvalue from stbl_qctypes_values where parameter = '" & SqlQuote(Parameter) & "' and qc_type = '" & SqlQuote(qc_type) & "'"
            result = LookUpQuery(query, True)

            ' The log entry carries the upper-cased type and the parameter name. The empty or
            ' Nothing result is still returned, so callers apply their own default.
            If result = "" Then
                'fehler loggen, optionaler Parameter fehlt in tabelle !
                MainWindow.LogEntry("PDF: optional Parameter not set: " & Parameter, MainWindow.LogTypes.LogTypInformation, questionnaire.QCTYPE.ToString.ToUpper & "|" & Parameter)

            End If
        End If

        Return result

    End Function

End Class
