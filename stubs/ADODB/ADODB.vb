' Stand-in for the ADODB (ActiveX Data Objects) library, which can't be had here. It is not ADO:
' it hands the SQL on to the framework's own providers, System.Data.Odbc for an ODBC connection
' string and System.Data.OleDb for one with "Provider=". Recordsets are read whole on the client,
' so RecordCount is exact and MoveFirst works after reading. Only the members velrifen calls are
' here, plus positional "?" parameters for new SQL.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Text.RegularExpressions

Namespace ADODB

    Public Enum CursorLocationEnum
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockBatchOptimistic = 4
    End Enum

    Public Enum DataTypeEnum
        adInteger = 3
        adDouble = 5
        adDate = 7
        adBoolean = 11
        adVarWChar = 202
        adLongVarWChar = 203
    End Enum

    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum

    ''' <summary>
    ''' Holds one open ODBC or OleDb connection. A string with a Provider= key goes to OleDb,
    ''' any other to ODBC.
    ''' </summary>
    Public Class Connection
        Friend Db As DbConnection
        Private _connectionString As String = ""

        ''' <summary>Only stored; recordsets are always read on the client.</summary>
        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseClient

        Public ReadOnly Property ConnectionString As String
            Get
                Return _connectionString
            End Get
        End Property

        Public Sub Open(ByVal connectionString As String)
            _connectionString = If(connectionString, "")
            If Regex.IsMatch(_connectionString, "(^|;)\s*Provider\s*=", RegexOptions.IgnoreCase) Then
                Db = New OleDbConnection(_connectionString)
            Else
                Db = New OdbcConnection(_connectionString)
            End If
            Db.Open()
        End Sub

        Public Sub Close()
            If Db IsNot Nothing Then
                Db.Dispose()
                Db = Nothing
            End If
        End Sub

        ''' <summary>Runs a statement; a SELECT gives its rows, anything else an empty recordset.</summary>
        Public Function Execute(ByVal commandText As String) As Recordset
            Dim cmd As New Command
            cmd.CommandText = commandText
            cmd.ActiveConnection = Me
            Return cmd.Execute()
        End Function
    End Class

    Public Class Command
        Private ReadOnly _parameters As New Parameters

        Public Property CommandText As String
        Public Property ActiveConnection As Connection

        ''' <summary>Values for the "?" placeholders of CommandText, in order.</summary>
        Public ReadOnly Property Parameters As Parameters
            Get
                Return _parameters
            End Get
        End Property

        Public Function CreateParameter(Optional ByVal Name As String = "",
                                        Optional ByVal Type As DataTypeEnum = DataTypeEnum.adVarWChar,
                                        Optional ByVal Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput,
                                        Optional ByVal Size As Integer = 0,
                                        Optional ByVal Value As Object = Nothing) As Parameter
            Dim p As New Parameter
            p.Name = Name
            p.Type = Type
            p.Direction = Direction
            p.Size = Size
            p.Value = Value
            Return p
        End Function

        Public Function Execute() As Recordset
            Dim rs As New Recordset
            rs.Load(ActiveConnection, CommandText, _parameters)
            Return rs
        End Function
    End Class

    Public Class Parameter
        Public Property Name As String
        Public Property Type As DataTypeEnum
        Public Property Direction As ParameterDirectionEnum
        Public Property Size As Integer
        Public Property Value As Object
    End Class

    Public Class Parameters
        Friend ReadOnly List As New List(Of Parameter)

        Public Sub Append(ByVal param As Parameter)
            List.Add(param)
        End Sub
    End Class

    ''' <summary>
    ''' All rows of one result, read on the client. NULL comes back as DBNull.Value.
    ''' </summary>
    Public Class Recordset
        Friend Names As New List(Of String)
        Friend Tables As New List(Of String)
        Friend Rows As New List(Of Object())
        Friend Position As Integer

        ''' <summary>These three are only stored; every recordset is static and read on the client.</summary>
        Public Property CursorLocation As CursorLocationEnum
        Public Property CursorType As CursorTypeEnum
        Public Property LockType As LockTypeEnum

        Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection)
            Load(ActiveConnection, Source, Nothing)
        End Sub

        Public ReadOnly Property RecordCount As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return Position >= Rows.Count
            End Get
        End Property

        ''' <summary>The cursor never goes before the first row, so BOF is True only when there are no rows.</summary>
        Public ReadOnly Property BOF As Boolean
            Get
                Return Rows.Count = 0
            End Get
        End Property

        Public Sub MoveFirst()
            Position = 0
        End Sub

        Public Sub MoveNext()
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            Position += 1
        End Sub

        ''' <summary>Lets go of the rows read.</summary>
        Public Sub Close()
            Names.Clear() : Tables.Clear() : Rows.Clear() : Position = 0
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        ''' <summary>
        ''' Runs sql and keeps every row. A bare table name is read as SELECT * FROM it, as ADO
        ''' does when the command type is not given.
        ''' </summary>
        Friend Sub Load(ByVal cn As Connection, ByVal sql As String, ByVal params As Parameters)
            If cn Is Nothing OrElse cn.Db Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            If Regex.IsMatch(sql, "^\s*[\w\[\]\.]+\s*;?\s*$") Then sql = "SELECT * FROM " & sql.Trim().TrimEnd(";"c)
            Close()
            Using cmd As DbCommand = cn.Db.CreateCommand()
                cmd.CommandText = sql
                If params IsNot Nothing Then
                    For Each p In params.List
                        Dim dp As DbParameter = cmd.CreateParameter()
                        dp.ParameterName = p.Name
                        SetType(dp, p.Type)
                        If p.Size > 0 Then dp.Size = p.Size
                        dp.Value = If(p.Value Is Nothing, DBNull.Value, p.Value)
                        cmd.Parameters.Add(dp)
                    Next
                End If
                ' KeyInfo makes the ODBC reader report each column's table, for "table.column" names.
                Dim behavior = If(TypeOf cn.Db Is OdbcConnection, CommandBehavior.KeyInfo, CommandBehavior.Default)
                Using reader As DbDataReader = cmd.ExecuteReader(behavior)
                    If reader.FieldCount = 0 Then Return
                    Dim schema As DataTable = Nothing
                    Try
                        schema = reader.GetSchemaTable()
                    Catch ex As Exception
                    End Try
                    For i = 0 To reader.FieldCount - 1
                        Names.Add(reader.GetName(i))
                        Dim table As String = ""
                        If schema IsNot Nothing AndAlso schema.Columns.Contains("BaseTableName") AndAlso i < schema.Rows.Count Then
                            table = schema.Rows(i)("BaseTableName").ToString()
                        End If
                        Tables.Add(table)
                    Next
                    While reader.Read()
                        Dim values(reader.FieldCount - 1) As Object
                        reader.GetValues(values)
                        Rows.Add(values)
                    End While
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' The parameter's type as ADO passes it: adDate as OLE DB's DATE, which Jet takes (a
        ''' timestamp with fractions of a second it refuses; ODBC's own DateTime is ADO's mapping
        ''' there), and adLongVarWChar as a long text, so texts over 255 characters bind.
        ''' </summary>
        Private Shared Sub SetType(ByVal dp As DbParameter, ByVal t As DataTypeEnum)
            Select Case t
                Case DataTypeEnum.adInteger : dp.DbType = DbType.Int32
                Case DataTypeEnum.adDouble : dp.DbType = DbType.Double
                Case DataTypeEnum.adBoolean : dp.DbType = DbType.Boolean
                Case DataTypeEnum.adDate
                    dp.DbType = DbType.DateTime
                    If TypeOf dp Is OleDbParameter Then DirectCast(dp, OleDbParameter).OleDbType = OleDbType.Date
                Case DataTypeEnum.adLongVarWChar
                    dp.DbType = DbType.String
                    If TypeOf dp Is OleDbParameter Then DirectCast(dp, OleDbParameter).OleDbType = OleDbType.LongVarWChar
                    If TypeOf dp Is OdbcParameter Then DirectCast(dp, OdbcParameter).OdbcType = OdbcType.NText
                Case Else : dp.DbType = DbType.String
            End Select
        End Sub
    End Class

    Public Class Fields
        Private ReadOnly _rs As Recordset

        Friend Sub New(ByVal rs As Recordset)
            _rs = rs
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _rs.Names.Count
            End Get
        End Property

        ''' <summary>
        ''' By position from 0, or by name ignoring case. A name "table.column" that is not a
        ''' column name itself matches the column of that table. An unknown name or position throws.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                If TypeOf Index Is String Then
                    Dim name As String = CStr(Index)
                    For i = 0 To _rs.Names.Count - 1
                        If String.Equals(_rs.Names(i), name, StringComparison.OrdinalIgnoreCase) Then Return New Field(_rs, i)
                    Next
                    Dim dot As Integer = name.LastIndexOf("."c)
                    If dot > 0 Then
                        For i = 0 To _rs.Names.Count - 1
                            If String.Equals(_rs.Tables(i), name.Substring(0, dot), StringComparison.OrdinalIgnoreCase) AndAlso
                               String.Equals(_rs.Names(i), name.Substring(dot + 1), StringComparison.OrdinalIgnoreCase) Then Return New Field(_rs, i)
                        Next
                    End If
                Else
                    Dim i As Integer = CInt(Index)
                    If i >= 0 AndAlso i < _rs.Names.Count Then Return New Field(_rs, i)
                End If
                Throw New ArgumentException("Item cannot be found in the collection corresponding to the requested name or ordinal: " & CStr(Index))
            End Get
        End Property
    End Class

    Public Class Field
        Private ReadOnly _rs As Recordset
        Private ReadOnly _index As Integer

        Friend Sub New(ByVal rs As Recordset, ByVal index As Integer)
            _rs = rs
            _index = index
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _rs.Names(_index)
            End Get
        End Property

        ''' <summary>The value in the current row; throws at EOF.</summary>
        Public ReadOnly Property Value As Object
            Get
                If _rs.EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
                Return _rs.Rows(_rs.Position)(_index)
            End Get
        End Property
    End Class

End Namespace
