' ODBC helpers for the Access database named by Utility_CONFIG.CONN_STRING. RunNCSql uses one
' cached shared connection through DBGetOpenConn and DBCloseConn, while every other helper opens
' and closes its own. TableExists and ColumnExists run a probe query and treat any error as
' absence. The remaining helpers reflag active ads, record the service run time, build Access
' timestamp text and map order numbers to ad ids.
Imports System.Data.Odbc

Public Module Utility_DATABASE
    ''' <summary>
    ''' The shared connection is created once and then closed and reopened, never replaced.
    ''' </summary>
    Private mOdbcConn As OdbcConnection

    Public Function DBGetOpenConn() As OdbcConnection
        Try

            If mOdbcConn Is Nothing Then
                ' The connection string is captured when the object is first created, so later
                ' changes to CONN_STRING do not reach this cached connection.
                mOdbcConn = New OdbcConnection(Utility_CONFIG.CONN_STRING)
            End If

            If mOdbcConn.State <> ConnectionState.Open Then
                mOdbcConn.Open()
            End If

        Catch ex As Exception
            ' The exception is rethrown unchanged, with its original stack.
            Throw
        End Try

        Return mOdbcConn

    End Function

    Public Sub DBCloseConn()

        ' DBGetOpenConn must have been called first, otherwise mOdbcConn is Nothing. Closing keeps
        ' the object so the next DBGetOpenConn reopens it.
        If mOdbcConn.State <> ConnectionState.Closed Then
            mOdbcConn.Close()
        End If

    End Sub

    Public Function FieldExists(ByVal p_strSql As String) As Boolean

        Dim bReturnValue As Boolean = False
        Dim odbcCommand As OdbcCommand
        Dim odbcConn As New OdbcConnection(CONN_STRING)
        odbcConn.Open()

        odbcCommand = New OdbcCommand(p_strSql, odbcConn)

        Dim odbcReader As OdbcDataReader = odbcCommand.ExecuteReader()

        ' Returns True when the given query yields at least one row. Query errors propagate.
        If odbcReader.HasRows Then
            bReturnValue = True
        Else
            bReturnValue = False
        End If

        odbcReader.Close()
        odbcReader = Nothing
        odbcCommand = Nothing

        odbcConn.Close()
        odbcConn = Nothing

        Return bReturnValue

    End Function

    Public Function RunNCSql(ByVal p_strSql As String) As Boolean
        Dim odbcCommand As OdbcCommand
        Dim odbcConn As OdbcConnection = DBGetOpenConn()
        Dim bSuccess As Boolean = False

        odbcCommand = New OdbcCommand(p_strSql, odbcConn)
        ' Returns True or throws. If ExecuteNonQuery throws, DBCloseConn is skipped and the shared
        ' connection stays open for the next DBGetOpenConn.
        odbcCommand.ExecuteNonQuery()
        bSuccess = True
        odbcCommand = Nothing
        DBCloseConn()

        Return bSuccess
    End Function

    Public Function TableExists(ByVal p_strTabellNavn As String) As Boolean

        Dim bReturnValue As Boolean = False
        Dim odbcConn As New OdbcConnection(CONN_STRING)
        odbcConn.Open()

        Dim odbcCommand As OdbcCommand
        Dim odbcReader As OdbcDataReader

        Dim bIsError As Boolean = False

        Dim strSql As String = "SELECT COUNT(*) from " & p_strTabellNavn

        odbcCommand = New OdbcCommand(strSql, odbcConn)

        odbcReader = Nothing

        ' Any failure counts as "table absent", whether the table is missing, the SQL is malformed
        ' or access is denied.
        Try
            odbcReader = odbcCommand.ExecuteReader()
        Catch ex As Exception
            bIsError = True
        End Try

        If bIsError = True Then
            bReturnValue = False
        Else
            bReturnValue = True
        End If

        odbcCommand = Nothing
        odbcReader = Nothing

        odbcConn.Close()
        odbcConn = Nothing

        Return bReturnValue

    End Function

    Public Function ColumnExists(ByVal p_strTabellNavn As String, ByVal p_strColumnName As String) As Boolean

        Dim bReturnValue As Boolean = False
        Dim odbcConn As New OdbcConnection(CONN_STRING)
        odbcConn.Open()

        Dim odbcCommand As OdbcCommand
        Dim odbcReader As OdbcDataReader

        Dim bIsError As Boolean = False

        ' The names are inserted into the SQL unquoted, so names with spaces make the query fail,
        ' and the result is False.
        Dim strSql As String = "SELECT " & p_strColumnName & " from " & p_strTabellNavn

        odbcCommand = New OdbcCommand(strSql, odbcConn)

        odbcReader = Nothing

        Try
            odbcReader = odbcCommand.ExecuteReader()
        Catch ex As Exception
            bIsError = True
        End Try

        If bIsError = True Then
            bReturnValue = False
        Else
            bReturnValue = True
        End If

        odbcCommand = Nothing
        odbcReader = Nothing

        odbcConn.Close()
        odbcConn = Nothing

        Return bReturnValue

    End Function

    Public Sub SetAllAdsToBeProsessed()

        Dim strSql As String

        Dim odbcConn As New OdbcConnection(CONN_STRING)
        odbcConn.Open()

        ' Flags only active ads (StoppetDato NULL) for the three channels. ZETT ads also get
        ' BilderEndret=1, and ads for any other AnnonseHvor are untouched.
        strSql = "UPDATE WebAd SET TilProsess=1 WHERE IsNull(StoppetDato) and AnnonseHvor='FINN'"
        Dim odbcCommand1 As New OdbcCommand(strSql, odbcConn)
        odbcCommand1.ExecuteNonQuery()

        strSql = "UPDATE WebAd SET TilProsess=1 WHERE IsNull(StoppetDato) and AnnonseHvor='AUTODB'"
        Dim odbcCommand2 As New OdbcCommand(strSql, odbcConn)
        odbcCommand2.ExecuteNonQuery()

        strSql = "UPDATE WebAd SET TilProsess=1,BilderEndret=1 WHERE IsNull(StoppetDato) and AnnonseHvor='ZETT'"
        Dim odbcCommand3 As New OdbcCommand(strSql, odbcConn)
        odbcCommand3.ExecuteNonQuery()

        odbcCommand1 = Nothing
        odbcCommand2 = Nothing
        odbcCommand3 = Nothing

        odbcConn.Close()
        odbcConn = Nothing


    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Public Sub UpdateDBRunTime(ByVal p_dtNow As DateTime)

        Dim odbcConn As New OdbcConnection(CONN_STRING)
        odbcConn.Open()

        ' Access date literals are delimited by #. The value is the given time in the form
        ' yyyy-MM-dd HH:mm, without seconds.
        Dim strSql As String = "UPDATE WebAdEvents SET TS=#" & GetTSForSql(p_dtNow) & "# WHERE System='Service' AND Type='ServiceLastRun'"

        Dim odbcCommand As New OdbcCommand(strSql, odbcConn)
        odbcCommand.ExecuteNonQuery()
        odbcCommand = Nothing

        odbcConn.Close()
        odbcConn = Nothing

    End Sub

    Public Function GetTSForSql() As String
        Return GetTSForSql(DateTime.Now())
    End Function

    Public Function GetTSForSql(ByVal dtNow As DateTime) As String

        Dim strTime As String

        ' The year is not padded, and the other parts go through AddZeroIfNeeded. Seconds are
        ' dropped, so two times within the same minute give the same text.
        strTime = dtNow.Year.ToString() & "-" & AddZeroIfNeeded(dtNow.Month) & "-" & AddZeroIfNeeded(dtNow.Day) & " " & AddZeroIfNeeded(dtNow.Hour) & ":" & AddZeroIfNeeded(dtNow.Minute)

        Return strTime

    End Function

    Public Function GetOrderNumIdMapForActiveAds() As Dictionary(Of String, Integer)

        Dim dict As New Dictionary(Of String, Integer)
        Dim odbcConn As New OdbcConnection(CONN_STRING)
        odbcConn.Open()

        Dim strSql As String = "SELECT OrdreNummer,WebAdID from WebAd where IsNull(StoppetDato)"

        Dim odbcCommand As New OdbcCommand(strSql, odbcConn)
        Dim odbcReader As OdbcDataReader = odbcCommand.ExecuteReader()

        Try
            While odbcReader.Read()
                ' Rows with a NULL or empty OrdreNummer are skipped. Keys are not trimmed, so
                ' values differing only by spaces become separate keys.
                If Not odbcReader.Item("OrdreNummer").Equals(DBNull.Value) AndAlso Not CStr(odbcReader.Item("OrdreNummer")) = "" Then
                    ' A repeated OrdreNummer makes Add throw ArgumentException. The Finally block
                    ' closes the reader and connection, and the exception then propagates.
                    dict.Add(CStr(odbcReader.Item("OrdreNummer")), CInt(odbcReader.Item("WebAdID")))
                End If
            End While
        Finally
            odbcReader.Close()
            odbcConn.Close()
        End Try

        odbcReader = Nothing
        odbcCommand = Nothing
        odbcConn = Nothing

        Return dict

    End Function

End Module
