' Brings the database reached over ODBC up to schema level 1.5.9 through version-gated steps that
' run in order. UpdateDBSchema reads the stored version once from the WebAdConfig row
' SYSTEM.DB_SCHEMA_VERSION. For each target version it asks IsDBSchemaUpdateRequired whether that
' target is newer, and if so it runs that version's create, alter, insert and update steps. Most
' steps first check whether their table, column or config row already exists, so a rerun skips
' what is there, but the wait-time steps overwrite unconditionally. A failure anywhere is reported
' and retried once after a pause, and a second failure is rethrown.
Imports System.Data.Odbc

Public Module Utility_DATABASE_UPDATE

    ''' <summary>
    ''' Lives for the whole process. The first failure sets it and nothing here clears it, so once
    ''' any run has failed, every later failure rethrows at once instead of retrying.
    ''' </summary>
    Private m_bHasFailedOnce As Boolean = False

    Public Sub UpdateDBSchema()
        Utility_LOG.Log("--------" & System.Reflection.MethodBase.GetCurrentMethod().Name.ToString, Nothing)

        ' Read once, before the Try. Every version check below compares against this same value,
        ' and an exception while reading it escapes without the retry logic. With no version row
        ' the value is "0.0.0", so every block runs.
        Dim strExistingSchemaVersion As String = GetCurrentDBSchemaVersion()

        Try

            ' Example: a stored "1.5.7" against "1.5.5" gives False, and both table steps are
            ' skipped. This block writes no version of its own; the stored version only advances
            ' in the later blocks.
            If IsDBSchemaUpdateRequired(strExistingSchemaVersion, "1.5.5") = True Then
                Add_WebAdEvents_1_5_5()
                Add_WebAdStatus_1_5_5()
            Else
                Utility_LOG.Log("--------UTILITY ---------DB schema: CURRENT DB SCHEMA LEVEL IS: " & strExistingSchemaVersion & " UPDATE TO 1.5.5 NOT REQUIRED", Nothing)
            End If


            ' The blocks must stay in ascending order because all of them test the one value read
            ' at the start. With "0.0.0", all three blocks run one after another.
            If IsDBSchemaUpdateRequired(strExistingSchemaVersion, "1.5.7") = True Then

                Add_AutoDBColumn_CarWebAvd_1_5_7()
                ' Each of these four steps checks for its own column or config row, so after a
                ' partial failure the retry skips whatever was already added.
                Add_AutoDBFields_WebAdConfig_1_5_7()

                Add_ZETTColumn_CarWebAvd_1_5_7()
                Add_ZETTFields_WebAdConfig_1_5_7()

                ' Must run before UpdateDBSchemaVersion, which only UPDATEs the
                ' SYSTEM.DB_SCHEMA_VERSION row. On a database without that row the UPDATE would
                ' change nothing and the new level would go unrecorded.
                Add_DBSCHEMAVERSION_To_Config_1_5_7()

                ' Overwrites both wait settings regardless of their current values. When the 1.5.9
                ' block also runs, its values replace these, so a database starting at "0.0.0"
                ' ends with 12 and 3.
                Update_Wait_Times_1_5_7()

                UpdateDBSchemaVersion("1.5.7")


            Else
                Utility_LOG.Log("--------UTILITY ---------DB schema: CURRENT DB SCHEMA LEVEL IS: " & strExistingSchemaVersion & " UPDATE TO 1.5.7 NOT REQUIRED", Nothing)

            End If

            ' Example: a stored "1.5.7" gives 9 > 7 on the last part, so only this block runs.
            If IsDBSchemaUpdateRequired(strExistingSchemaVersion, "1.5.9") = True Then
                Update_Wait_Times_1_5_9()
                UpdateDBSchemaVersion("1.5.9")
            Else
                Utility_LOG.Log("--------UTILITY ---------DB schema: CURRENT DB SCHEMA LEVEL IS: " & strExistingSchemaVersion & " UPDATE TO 1.5.9 NOT REQUIRED", Nothing)
            End If


            Try


            Catch ex As Exception
                Utility_NOTIFY.NOTIFYBelvevoErrorDetail(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString, "DB SCHEMA ALTER TABLE FAILED:-:::: " & ex.StackTrace)

            End Try


        Catch ex As Exception
            Dim strProblem As String = ""
            ' On the first failure the code notifies, sets the flag, waits and starts over through
            ' recursion. The recursive call rereads the stored version, so blocks that already
            ' wrote their level are skipped the second time.
            If m_bHasFailedOnce = False Then
                strProblem = "DB SCHEMA UPDATE FAILED::::FIRST TIME:::::-NOTIFY EMAIL,SLEEP ONE HOUR AND TRY AGAIN "
            Else
                strProblem = "DB SCHEMA UPDATE FAILED::::SECOND TIME:::::THROW THE EXCEPTION UP AND THE APP WILL CONTINUE "

            End If
            ' The notification is sent on both attempts with the stack trace appended; the message
            ' text only records which attempt failed.
            Utility_NOTIFY.NOTIFYBelvevoEmail(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString, strProblem & ex.StackTrace)

            If m_bHasFailedOnce = False Then
                m_bHasFailedOnce = True
                Utility_GENERAL.SleepMinutes(10)
                ' The nested call has its own Try. Because the flag is now True, a failure inside
                ' it rethrows, and that exception passes out of this Catch to the caller as well.
                UpdateDBSchema()
            Else
                ' Throw with no argument rethrows the original exception and keeps its stack
                ' trace.
                Throw

            End If

        End Try

    End Sub
    ''' <summary>
    ''' Plain UPDATEs that store the values as text in Verdi. If a row is missing from WebAdConfig,
    ''' nothing is changed, because no INSERT is made.
    ''' </summary>
    Private Sub Update_Wait_Times_1_5_9()
        ' TO SPEED UP TESTING IN AUGUST 2011 DURING THE CHANGES TO ALWAYS SEND INFORMATION EMAIL
        Utility_DATABASE.RunNCSql("UPDATE WebAdConfig SET Verdi = '12' WHERE Gjelder = 'COMMON' AND Navn = 'SLEEP_WAIT_RESULT'")
        Utility_DATABASE.RunNCSql("UPDATE WebAdConfig SET Verdi = '3' WHERE Gjelder = 'COMMON' AND Navn = 'SLEEP_MAIN_RUN'")

        Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.9-WebAdConfig->COMMON.SLEEP_WAIT_RESULT UPDATED TO 12", Nothing)
        Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.9-WebAdConfig->COMMON.SLEEP_MAIN_RUN UPDATED TO 3", Nothing)

    End Sub
    ''' <summary>
    ''' Same two settings as the 1.5.9 step. Whichever of the two steps runs last decides the final
    ''' values.
    ''' </summary>
    Private Sub Update_Wait_Times_1_5_7()
        Utility_DATABASE.RunNCSql("UPDATE WebAdConfig SET Verdi = '8' WHERE Gjelder = 'COMMON' AND Navn = 'SLEEP_WAIT_RESULT'")
        Utility_DATABASE.RunNCSql("UPDATE WebAdConfig SET Verdi = '4' WHERE Gjelder = 'COMMON' AND Navn = 'SLEEP_MAIN_RUN'")

        Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-WebAdConfig->COMMON.SLEEP_WAIT_RESULT UPDATED TO 8", Nothing)
        Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-WebAdConfig->COMMON.SLEEP_MAIN_RUN UPDATED TO 4", Nothing)

    End Sub

    ''' <summary>
    ''' Single quotes are doubled so the version text cannot end the SQL literal early. Only an
    ''' existing row is updated, which is why the 1.5.7 block inserts the row first.
    ''' </summary>
    Private Sub UpdateDBSchemaVersion(ByVal p_strVersion As String)
        Utility_DATABASE.RunNCSql("UPDATE WebAdConfig SET Verdi='" & p_strVersion.Replace("'", "''") & "' WHERE Gjelder='SYSTEM' and Navn='DB_SCHEMA_VERSION'")

        Utility_LOG.Log("--------UTILITY ---------DB schema: " & p_strVersion & "-WebAdConfig->SYSTEM.DB_SCHEMA_VERSION UPDATED TO " & p_strVersion, Nothing)
    End Sub

    ''' <summary>
    ''' Opens its own connection instead of going through the Utility_DATABASE helpers. Without a
    ''' matching row it returns the default "0.0.0", which compares lower than every target version.
    ''' </summary>
    Private Function GetCurrentDBSchemaVersion() As String


        Dim objConnection As OdbcConnection = New OdbcConnection(Utility_CONFIG.CONN_STRING)
        objConnection.Open()
        Dim objCommand As OdbcCommand
        Dim objDataReader As OdbcDataReader
        Dim strSql = "select * from WebAdConfig where Gjelder='SYSTEM' and Navn='DB_SCHEMA_VERSION'"
        objCommand = New OdbcCommand(strSql, objConnection)
        objDataReader = objCommand.ExecuteReader()

        Dim strVersion As String = "0.0.0"
        If objDataReader.HasRows = True Then
            While objDataReader.Read()
                ' When several rows match, each one overwrites the last, so the final row read
                ' wins. A DBNull Verdi makes CStr throw.
                strVersion = (Trim(CStr(objDataReader("Verdi"))))

            End While

        End If
        objConnection.Close()
        objDataReader.Close()
        objDataReader = Nothing
        objCommand = Nothing
        objConnection = Nothing
        Return strVersion
    End Function

    ''' <summary>
    ''' Compares two dotted three-part versions numerically, part by part from the left, and returns
    ''' True only when the second is strictly greater. Each string needs at least three parts that
    ''' CInt can convert. Fewer parts raise an index error and non-numeric parts a cast error, and
    ''' UpdateDBSchema's handler catches both. Comparing as numbers is what makes "1.5.10" count as
    ''' newer than "1.5.9" (10 &gt; 9); a string comparison would give the opposite.
    ''' </summary>
    Private Function IsDBSchemaUpdateRequired(ByVal strExistingVersionNumber As String, ByVal strNewVersionNumber As String) As Boolean
        Dim bUPDATE_REQUIRED As Boolean = False

        Dim strExistingVersion() As String = strExistingVersionNumber.Split("."c)

        Dim strNewVersion() As String = strNewVersionNumber.Split("."c)

        Dim m_iBigPartOne As Integer
        Dim m_iMediumPartOne As Integer
        Dim m_iSmallPartOne As Integer

        Dim m_iBigPartTwo As Integer
        Dim m_iMediumPartTwo As Integer
        Dim m_iSmallPartTwo As Integer

        ' Any parts after the third are ignored.
        m_iBigPartOne = CInt(strExistingVersion(0))
        m_iMediumPartOne = CInt(strExistingVersion(1))
        m_iSmallPartOne = CInt(strExistingVersion(2))


        m_iBigPartTwo = CInt(strNewVersion(0))
        m_iMediumPartTwo = CInt(strNewVersion(1))
        m_iSmallPartTwo = CInt(strNewVersion(2))


        ' REMEMBER PARAMETER 2 IS THE NEW VERSION THAT MUST BE HIGHER THAN PARAMETER ONE

        If m_iBigPartTwo > m_iBigPartOne Then
            'new version is bigger, update needed
            bUPDATE_REQUIRED = True

        ElseIf m_iBigPartTwo < m_iBigPartOne Then
            'existing version is newer, no update
            bUPDATE_REQUIRED = False

        ElseIf m_iBigPartTwo = m_iBigPartOne Then
            'Ok checking next level of significant
            If m_iMediumPartTwo > m_iMediumPartOne Then
                'new version is bigger, update needed
                bUPDATE_REQUIRED = True
            ElseIf m_iMediumPartTwo < m_iMediumPartOne Then
                'existing version is newer, no update
                bUPDATE_REQUIRED = False
            ElseIf m_iMediumPartTwo = m_iMediumPartOne Then
                ' Example: existing "1.5.7" and new "1.5.9" give major 1 = 1, minor 5 = 5, patch 9
                ' > 7, so the result is True.
                If m_iSmallPartTwo > m_iSmallPartOne Then
                    'new version is bigger, update needed
                    bUPDATE_REQUIRED = True
                ElseIf m_iSmallPartTwo < m_iSmallPartOne Then
                    'existing version is newer, no update
                    bUPDATE_REQUIRED = False
                ElseIf m_iSmallPartTwo = m_iSmallPartOne Then
                    ' Equal versions need no update, so rerunning at the same level does nothing.
                    bUPDATE_REQUIRED = False
                End If

            End If

        End If

        Return bUPDATE_REQUIRED

    End Function

    ''' <summary>
    ''' Creates the events table and seeds it with two rows. The existence test looks only at the
    ''' table: if the table is present, the method returns and logs both seed rows as existing
    ''' without checking for them.
    ''' </summary>
    Private Sub Add_WebAdEvents_1_5_5()
        If Utility_DATABASE.TableExists("WebAdEvents") = True Then
            Utility_LOG.Log("--------UTILITY ---------DB schema:OK 1.5.5-Table WebAdEvents allready exists", Nothing)

            Utility_LOG.Log("--------UTILITY ---------DB schema:OK 1.5.5-Field WebAdEvents -> SERVICE ServiceLastRun allready exists", Nothing)

            Utility_LOG.Log("--------UTILITY ---------DB schema:OK 1.5.5-Field WebAdEvents -> FINN LastStatusUpdate allready exists", Nothing)
            Exit Sub
        Else

            Dim objConnection As OdbcConnection = New OdbcConnection(Utility_CONFIG.CONN_STRING)
            objConnection.Open()

            ' The seed INSERTs set only SYSTEM and TYPE. ID is generated, and CONNECTED_WEBADID,
            ' TS and INFO start empty.
            Dim strSql As String = "CREATE TABLE WebAdEvents(ID AUTOINCREMENT,TYPE TEXT,SYSTEM TEXT,CONNECTED_WEBADID INTEGER,TS DATETIME,INFO TEXT)"

            Dim objcommandTableCreate As New OdbcCommand(strSql, objConnection)
            Dim objcommandInsertServiceRun As New OdbcCommand("INSERT INTO WebAdEvents(SYSTEM,TYPE) VALUES ('SERVICE','ServiceLastRun')", objConnection)
            Dim objcommandInsertFinnstUpdate As New OdbcCommand("INSERT INTO WebAdEvents(SYSTEM,TYPE) VALUES ('FINN','LastStatusUpdate')", objConnection)

            ' The CREATE must succeed before the inserts can run. If any command fails, Finally
            ' still closes the connection and the exception goes up to UpdateDBSchema, and the
            ' table may already exist by then. The retry then finds the table and skips the
            ' inserts.
            Try
                objcommandTableCreate.ExecuteNonQuery()
                objcommandInsertServiceRun.ExecuteNonQuery()
                objcommandInsertFinnstUpdate.ExecuteNonQuery()
            Finally
                objConnection.Close()
            End Try

            objConnection = Nothing
            objcommandInsertServiceRun = Nothing
            objcommandInsertFinnstUpdate = Nothing

            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.5-Table WebAdEvents created successfully", Nothing)
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.5-Field WebAdEvents -> SERVICE ServiceLastRun added", Nothing)

            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.5-Field WebAdEvents -> FINN LastStatusUpdate added", Nothing)

        End If


    End Sub

    ''' <summary>
    ''' Follows the same pattern as the events table but adds no seed rows.
    ''' </summary>
    Private Sub Add_WebAdStatus_1_5_5()
        If Utility_DATABASE.TableExists("WebAdStatus") = True Then
            Utility_LOG.Log("--------UTILITY ---------DB schema:OK 1.5.5-Table WebAdStatus already exists", Nothing)
            Exit Sub
        Else

            Dim objConnection As OdbcConnection = New OdbcConnection(Utility_CONFIG.CONN_STRING)
            objConnection.Open()

            ' Built with line continuations into one CREATE statement. ID uses AUTOINCREMENT as in
            ' the events table, and the counter columns are declared NUMBER.
            Dim strSql As String = "CREATE TABLE WebAdStatus " & _
                                   "(ID AUTOINCREMENT," & _
                                    "SYSTEM TEXT," & _
                                    "PARTNERID TEXT," & _
                                    "WEBADID NUMBER," & _
                                    "ORDERNO TEXT," & _
                                    "TS DATETIME," & _
                                    "NO_OF_VIEWINGS NUMBER," & _
                                    "NO_OF_EMAILS NUMBER," & _
                                    "NO_OF_GENERAL_EMAILS NUMBER" & _
                             ")"

            Dim objcommandTableCreate As New OdbcCommand(strSql, objConnection)

            ' Finally closes the connection whether or not the CREATE succeeds, and any failure
            ' propagates to the retry handler.
            Try
                objcommandTableCreate.ExecuteNonQuery()
            Finally
                objConnection.Close()
            End Try

            objConnection = Nothing
            objcommandTableCreate = Nothing

            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.5-Table WebAdStatus created successfully", Nothing)
        End If


    End Sub


    ''' <summary>
    ''' Inserts the version row with "0.0.0" only when it is missing, so an existing version is
    ''' never reset. UpdateDBSchemaVersion then overwrites that value at the end of the 1.5.7 block.
    ''' </summary>
    Private Sub Add_DBSCHEMAVERSION_To_Config_1_5_7()

        ' FieldExists receives a whole SELECT for one Gjelder/Navn pair, so here it tests for a
        ' config row, not a table column.
        If Utility_DATABASE.FieldExists("SELECT * FROM WebAdConfig WHERE Gjelder='SYSTEM' AND Navn='DB_SCHEMA_VERSION'") = False Then
            'field does not exist, creating it
            Utility_DATABASE.RunNCSql("INSERT INTO WebAdConfig (Gjelder, Navn, Verdi) VALUES ('SYSTEM', 'DB_SCHEMA_VERSION', '0.0.0')")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-Field SYSTEM.DB_SCHEMA_VERSION added successfully to WEBADCONFIG", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field SYSTEM.DB_SCHEMA_VERSION allready exists", Nothing)

        End If

    End Sub


    ''' <summary>
    ''' Changes CONNECTED_WEBADID to INTEGER without the existence check that the Add_ steps use.
    ''' </summary>
    Private Sub AlterColumnType_WebAdEvents()
        Utility_DATABASE.RunNCSql("ALTER TABLE WebAdEvents ALTER COLUMN CONNECTED_WEBADID INTEGER")
        Utility_LOG.Log("--------UTILITY ---------DB schema: -WebAdEvents alter table successfully", Nothing)
    End Sub

    ''' <summary>
    ''' Changes the four NUMBER columns created by Add_WebAdStatus_1_5_5 to INTEGER, one statement
    ''' per column, and logs once after all four.
    ''' </summary>
    Private Sub AlterColumnType_WebAdStatus()

        Utility_DATABASE.RunNCSql("ALTER TABLE WebAdStatus ALTER COLUMN WEBADID INTEGER")
        Utility_DATABASE.RunNCSql("ALTER TABLE WebAdStatus ALTER COLUMN NO_OF_VIEWINGS INTEGER")
        Utility_DATABASE.RunNCSql("ALTER TABLE WebAdStatus ALTER COLUMN NO_OF_EMAILS INTEGER")
        Utility_DATABASE.RunNCSql("ALTER TABLE WebAdStatus ALTER COLUMN NO_OF_GENERAL_EMAILS INTEGER")
        Utility_LOG.Log("--------UTILITY ---------DB schema: -WebAdStatus alter table successfully", Nothing)
    End Sub


    ''' <summary>
    ''' ColumnExists guards the ALTER, so the TEXT column is added only once and a rerun just logs
    ''' that it exists.
    ''' </summary>
    Private Sub Add_AutoDBColumn_CarWebAvd_1_5_7()
        If Utility_DATABASE.ColumnExists("CarWEBAvd", "AutodbPartnerID") = False Then
            Utility_DATABASE.RunNCSql("ALTER TABLE CarWEBAvd ADD AutodbPartnerID TEXT")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The column CarWebAvd.AutodbPartnerID added successfully", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The column AutodbPartnerID allready exist in table CarWEBAvd", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Inserts each default config row for this Gjelder group only when it is missing, and leaves
    ''' any value already set untouched. The defaults are 'False' for the two flags, an empty
    ''' partner id, 12 for the active-month count, and two FTP address rows.
    ''' </summary>
    Private Sub Add_AutoDBFields_WebAdConfig_1_5_7()

        If Utility_DATABASE.FieldExists("SELECT * FROM WebAdConfig WHERE Gjelder='AUTODB' AND Navn='RUN_ADS'") = False Then
            'field does not exist, creating it
            Utility_DATABASE.RunNCSql("INSERT INTO WebAdConfig (Gjelder, Navn, Verdi) VALUES ('AUTODB', 'RUN_ADS', 'False')")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field AUTODB.RUN_ADS created successfully", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field AUTODB.RUN_ADS allready exists", Nothing)

        End If

        If Utility_DATABASE.FieldExists("SELECT * FROM WebAdConfig WHERE Gjelder='AUTODB' AND Navn='PARTNERID'") = False Then
            'field does not exist, creating it
            Utility_DATABASE.RunNCSql("INSERT INTO WebAdConfig (Gjelder, Navn, Verdi) VALUES ('AUTODB', 'PARTNERID', '')")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field AUTODB.PARTNERID created successfully", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field AUTODB.PARTNERID allready exists", Nothing)

        End If

        ' Each row check stands alone. If one fails partway through, the rows inserted before it
        ' remain, and the retry skips them.
        If Utility_DATABASE.FieldExists("SELECT * FROM WebAdConfig WHERE Gjelder='AUTODB' AND Navn='PRODUKSJON'") = False Then
            'field does not exist, creating it
            Utility_DATABASE.RunNCSql("INSERT INTO WebAdConfig (Gjelder, Navn, Verdi) VALUES ('AUTODB', 'PRODUKSJON', 'False')")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field AUTODB.PRODUKSJON created successfully", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field AUTODB.PRODUKSJON allready exists", Nothing)

        End If

        If Utility_DATABASE.FieldExists("SELECT * FROM WebAdConfig WHERE Gjelder='AUTODB' AND Navn='AD_ACTIVE_MONTHS'") = False Then
            'field does not exist, creating it
            Utility_DATABASE.RunNCSql("INSERT INTO WebAdConfig (Gjelder, Navn, Verdi) VALUES ('AUTODB', 'AD_ACTIVE_MONTHS', '12')")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field AUTODB.AD_ACTIVE_MONTHS created successfully", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field AUTODB.AD_ACTIVE_MONTHS allready exists", Nothing)

        End If

        If Utility_DATABASE.FieldExists("SELECT * FROM WebAdConfig WHERE Gjelder='AUTODB' AND Navn='FTP_URL_PROD'") = False Then
            'field does not exist, creating it
            Utility_DATABASE.RunNCSql("INSERT INTO WebAdConfig (Gjelder, Navn, Verdi) VALUES ('AUTODB', 'FTP_URL_PROD', 'ftp://import.autodb.no/')")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field AUTODB.FTP_URL_PROD created successfully", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field AUTODB.FTP_URL_PROD allready exists", Nothing)

        End If

        If Utility_DATABASE.FieldExists("SELECT * FROM WebAdConfig WHERE Gjelder='AUTODB' AND Navn='FTP_URL_TEST'") = False Then
            'field does not exist, creating it
            Utility_DATABASE.RunNCSql("INSERT INTO WebAdConfig (Gjelder, Navn, Verdi) VALUES ('AUTODB', 'FTP_URL_TEST', 'ftp://prod3.hosting.example/')")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field AUTODB.FTP_URL_TEST created successfully", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field AUTODB.FTP_URL_TEST allready exists", Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Uses the same guard-then-ALTER pattern as the column step above, for a second partner-id
    ''' column on the same table.
    ''' </summary>
    Private Sub Add_ZETTColumn_CarWebAvd_1_5_7()
        If Utility_DATABASE.ColumnExists("CarWEBAvd", "ZettPartnerID") = False Then
            Utility_DATABASE.RunNCSql("ALTER TABLE CarWEBAvd ADD ZettPartnerID TEXT")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The column CarWebAvd.ZettPartnerID added successfully", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The column ZettPartnerID allready exist in table CarWEBAvd", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the config-row step above for a second Gjelder group, with the same keys and the
    ''' same defaults. Only the group name and the two FTP addresses differ.
    ''' </summary>
    Private Sub Add_ZETTFields_WebAdConfig_1_5_7()

        If Utility_DATABASE.FieldExists("SELECT * FROM WebAdConfig WHERE Gjelder='ZETT' AND Navn='RUN_ADS'") = False Then
            'field does not exist, creating it
            Utility_DATABASE.RunNCSql("INSERT INTO WebAdConfig (Gjelder, Navn, Verdi) VALUES ('ZETT', 'RUN_ADS', 'False')")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field ZETT.RUN_ADS created successfully", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field ZETT.RUN_ADS allready exists", Nothing)

        End If

        If Utility_DATABASE.FieldExists("SELECT * FROM WebAdConfig WHERE Gjelder='ZETT' AND Navn='PARTNERID'") = False Then
            'field does not exist, creating it
            Utility_DATABASE.RunNCSql("INSERT INTO WebAdConfig (Gjelder, Navn, Verdi) VALUES ('ZETT', 'PARTNERID', '')")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field ZETT.PARTNERID created successfully", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field ZETT.PARTNERID allready exists", Nothing)

        End If

        If Utility_DATABASE.FieldExists("SELECT * FROM WebAdConfig WHERE Gjelder='ZETT' AND Navn='PRODUKSJON'") = False Then
            'field does not exist, creating it
            Utility_DATABASE.RunNCSql("INSERT INTO WebAdConfig (Gjelder, Navn, Verdi) VALUES ('ZETT', 'PRODUKSJON', 'False')")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field ZETT.PRODUKSJON created successfully", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field ZETT.PRODUKSJON allready exists", Nothing)

        End If

        If Utility_DATABASE.FieldExists("SELECT * FROM WebAdConfig WHERE Gjelder='ZETT' AND Navn='AD_ACTIVE_MONTHS'") = False Then
            'field does not exist, creating it
            Utility_DATABASE.RunNCSql("INSERT INTO WebAdConfig (Gjelder, Navn, Verdi) VALUES ('ZETT', 'AD_ACTIVE_MONTHS', '12')")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field ZETT.AD_ACTIVE_MONTHS created successfully", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field ZETT.AD_ACTIVE_MONTHS allready exists", Nothing)

        End If

        If Utility_DATABASE.FieldExists("SELECT * FROM WebAdConfig WHERE Gjelder='ZETT' AND Navn='FTP_URL_PROD'") = False Then
            'field does not exist, creating it
            Utility_DATABASE.RunNCSql("INSERT INTO WebAdConfig (Gjelder, Navn, Verdi) VALUES ('ZETT', 'FTP_URL_PROD', 'ftp://import.zett.no/')")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field ZETT.FTP_URL_PROD created successfully", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field ZETT.FTP_URL_PROD allready exists", Nothing)

        End If

        If Utility_DATABASE.FieldExists("SELECT * FROM WebAdConfig WHERE Gjelder='ZETT' AND Navn='FTP_URL_TEST'") = False Then
            'field does not exist, creating it
            Utility_DATABASE.RunNCSql("INSERT INTO WebAdConfig (Gjelder, Navn, Verdi) VALUES ('ZETT', 'FTP_URL_TEST', 'ftp://www.staging.test.zett.no/')")
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field ZETT.FTP_URL_TEST created successfully", Nothing)
        Else
            Utility_LOG.Log("--------UTILITY ---------DB schema: 1.5.7-The config field ZETT.FTP_URL_TEST allready exists", Nothing)

        End If

    End Sub

End Module
