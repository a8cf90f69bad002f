' Links each marketplace (AUTODB, FINN, ZETT) to its partner-id column in CarWEBAvd and its
' configured settings, then answers department questions from them. UseDepartments checks the
' table for any partner id. FindDepartments maps each department number to its partner id, or
' returns a single NO_DEPARTMENTS entry holding the configured id. FindDistinctPartnerids turns
' the configured department map around into partner id to department list. The GetPartnerIDInfo
' functions join those partner ids into one label. GetSqlDepartmentCriteria turns a department
' list into the AvdID clause that ProcessWebAdRows appends.
Imports System.Data.Odbc

Public Module Utility_ADS_DEPARTMENTS

    ''' <summary>
    ''' Returns True as soon as any CarWEBAvd row has a non-null, non-empty partner id in the
    ''' marketplace's column. Empty rows leave it False and the loop continues, and an empty table
    ''' gives False. An unrecognised system name leaves the column name empty, and reading a row by
    ''' that name throws.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function UseDepartments(ByVal p_strSystem As String, ByVal p_conn As OdbcConnection) As Boolean

        'p_strSystem = "AUTODB", "FINN" or "ZETT"
        'p_conn = A valid open connection to the database 
        Dim strPartnerIdMapsToColumnInTableCarWebAvd As String = ""
        Select Case p_strSystem
            Case "FINN"
                strPartnerIdMapsToColumnInTableCarWebAvd = "FinnPartnerID"
            Case "AUTODB"
                strPartnerIdMapsToColumnInTableCarWebAvd = "AutodbPartnerID"
            Case "ZETT"
                strPartnerIdMapsToColumnInTableCarWebAvd = "ZettPartnerID"
        End Select
        UseDepartments = False
        Dim cmd As OdbcCommand
        Dim reader As OdbcDataReader
        Dim strSQL As String
        strSQL = "SELECT * FROM CarWEBAvd"
        cmd = New OdbcCommand(strSQL, p_conn)
        reader = cmd.ExecuteReader()
        If reader.HasRows Then
            While reader.Read
                ' DBNull is tested first because CStr on DBNull throws, and only after that can
                ' the empty-string test run.
                If reader.Item(strPartnerIdMapsToColumnInTableCarWebAvd).Equals(System.DBNull.Value) Then
                    UseDepartments = False
                ElseIf CStr(reader.Item(strPartnerIdMapsToColumnInTableCarWebAvd)) = "" Then
                    UseDepartments = False
                Else
                    UseDepartments = True
                    Exit While
                End If
            End While
        Else
            UseDepartments = False
        End If
        reader.Close()
    End Function

    ''' <summary>
    ''' Unlike UseDepartments, the choice here follows the USE_DEPARTMENTS setting rather than the
    ''' table contents.
    ''' </summary>
    Public Function FindDepartments(ByVal p_strSystem As String, ByVal p_conn As OdbcConnection) As Dictionary(Of String, String)

        'p_strSystem = "AUTODB", "FINN" or "ZETT"
        'p_conn = A valid open connection to the database 


        'Nr (PK),ONShowAdPeriodically,ONReportToFinn,AutodbPartnerID,FinnPartnerID,ZettPartnerID
        Dim conf As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim blnUse As Boolean = False
        Dim strPartnerIDColumn As String = ""
        Dim strPartnerIDConf As String = ""
        Select Case p_strSystem
            Case "FINN"
                blnUse = Utility_CONFIG.FINN_USE_DEPARTMENTS
                strPartnerIDColumn = "FinnPartnerID"
                strPartnerIDConf = "FINN.PARTNERID"
            Case "AUTODB"
                blnUse = Utility_CONFIG.AUTODB_USE_DEPARTMENTS
                strPartnerIDColumn = "AutodbPartnerID"
                strPartnerIDConf = "AUTODB.PARTNERID"
            Case "ZETT"
                blnUse = Utility_CONFIG.ZETT_USE_DEPARTMENTS
                strPartnerIDColumn = "ZettPartnerID"
                strPartnerIDConf = "ZETT.PARTNERID"
        End Select
        If blnUse Then
            Dim objCommand As OdbcCommand
            Dim objReader As OdbcDataReader
            Dim strSQL As String = "SELECT Nr," & strPartnerIDColumn & " from CarWEBAvd"
            objCommand = New OdbcCommand(strSQL, p_conn)
            objReader = objCommand.ExecuteReader()
            While objReader.Read
                ' Rows with a null or empty partner id are left out, so departments with no id for
                ' this marketplace never appear in the map.
                If objReader.Item(strPartnerIDColumn).Equals(System.DBNull.Value) Then
                ElseIf CStr(objReader.Item(strPartnerIDColumn)) = "" Then
                Else
                    ' Keys are the Nr values as strings; a repeated Nr would make Add throw.
                    conf.Add(CStr(objReader.Item("Nr")), CStr(objReader.Item(strPartnerIDColumn)))
                End If
            End While
            objReader.Close()
            objReader = Nothing
            objCommand = Nothing
        Else
            ' Without departments, the result has exactly one entry, whose key is the literal
            ' "NO_DEPARTMENTS" and whose value is the partner id from configuration.
            conf.Add("NO_DEPARTMENTS", Utility_CONFIG.CONFIG(strPartnerIDConf))
        End If
        Return conf
    End Function


    ''' <summary>
    ''' Groups the configured department map by partner id. For example, {"1":"A","2":"B","3":"A"}
    ''' becomes {"A":["1","3"],"B":["2"]}. Without departments, the configured partner id maps to
    ''' the one-item list ["NO_DEPARTMENTS"].
    ''' </summary>
    Public Function FindDistinctPartnerids(ByVal p_strSystem As String) As Dictionary(Of String, List(Of String))

        'p_strSystem = "AUTODB", "FINN" or "ZETT"

        'Nr, PartnerID
        Dim conf As New Dictionary(Of String, List(Of String))

        Dim departments As Dictionary(Of String, String) = Nothing
        Dim blnUse As Boolean = False
        Dim strPartnerIDColumn As String = ""
        Dim strPartnerIDConf As String = ""
        Select Case p_strSystem
            Case "FINN"
                blnUse = Utility_CONFIG.FINN_USE_DEPARTMENTS
                strPartnerIDColumn = "FinnPartnerID"
                strPartnerIDConf = "FINN.PARTNERID"
                departments = Utility_CONFIG.FINN_DEPARTMENTS
            Case "AUTODB"
                blnUse = Utility_CONFIG.AUTODB_USE_DEPARTMENTS
                strPartnerIDColumn = "AutodbPartnerID"
                strPartnerIDConf = "AUTODB.PARTNERID"
                departments = Utility_CONFIG.AUTODB_DEPARTMENTS
            Case "ZETT"
                blnUse = Utility_CONFIG.ZETT_USE_DEPARTMENTS
                strPartnerIDColumn = "ZettPartnerID"
                strPartnerIDConf = "ZETT.PARTNERID"
                departments = Utility_CONFIG.ZETT_DEPARTMENTS
        End Select
        If blnUse Then
            Dim kvp As KeyValuePair(Of String, String)
            For Each kvp In departments
                If Not conf.ContainsKey(kvp.Value) Then
                    Dim listAvdIds As New List(Of String)
                    listAvdIds.Add(kvp.Key)
                    conf.Add(kvp.Value, listAvdIds)
                Else
                    ' The existing list is extended in place and then stored again under the same
                    ' key, so the remove-and-add leaves the same list object in the map.
                    Dim listAvdIds As List(Of String) = conf(kvp.Value)
                    listAvdIds.Add(kvp.Key)
                    conf.Remove(kvp.Value)
                    conf.Add(kvp.Value, listAvdIds)
                End If
            Next
        Else
            Dim list As New List(Of String)
            list.Add("NO_DEPARTMENTS")
            conf.Add(Utility_CONFIG.CONFIG(strPartnerIDConf), list)
        End If
        Return conf
    End Function


    ''' <summary>
    ''' Joins the department numbers with OR inside parentheses: {"3","7"} gives "(AvdID=3 OR
    ''' AvdID=7)". Values go in unquoted, so they must be numeric text, and an empty list returns
    ''' "()".
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function GetSqlDepartmentCriteria(ByVal p_list As List(Of String)) As String
        Dim strRetVal As String = ""
        Dim strAvdID As String
        For Each strAvdID In p_list
            If strRetVal = "" Then
                strRetVal = "AvdID=" & strAvdID
            Else
                strRetVal = strRetVal & " OR " & "AvdID=" & strAvdID
            End If
        Next
        Return "(" & strRetVal & ")"
    End Function


    ''' <summary>
    ''' Joins the FINN partner ids with "_" and writes an empty id as "Ingen". blnFirst turns False
    ''' only after a non-empty id, so no underscore comes before an entry until one has been
    ''' written. Keys "", "A", "B" give "IngenA_B", while "A", "" give "A_Ingen".
    ''' </summary>
    Public Function GetPartnerIDInfoFINN() As String
        Dim strRetVal As String = ""
        Dim blnFirst As Boolean = True
        Dim KeyValuePair As KeyValuePair(Of String, List(Of String))
        For Each KeyValuePair In Utility_CONFIG.FINN_DISTINCT_PARTNERIDS
            Dim strPartnerId As String = KeyValuePair.Key
            If Not blnFirst Then
                strRetVal = strRetVal & "_"
            End If
            If strPartnerId = "" Then
                strRetVal = strRetVal & "Ingen"
            Else
                strRetVal = strRetVal & strPartnerId
                If blnFirst = True Then
                    'Initialize blnFirst ONCE, after that update strPartnerId, and append a "_" if blnFirst = false
                    blnFirst = False
                End If
            End If
        Next
        Return strRetVal
    End Function

    ''' <summary>
    ''' Same joining rules as GetPartnerIDInfoFINN, applied to the ZETT partner ids.
    ''' </summary>
    Public Function GetPartnerIDInfoZETT() As String
        Dim strRetVal As String = ""
        Dim blnFirst As Boolean = True
        Dim KeyValuePair As KeyValuePair(Of String, List(Of String))
        For Each KeyValuePair In Utility_CONFIG.ZETT_DISTINCT_PARTNERIDS
            Dim strPartnerId As String = KeyValuePair.Key
            If Not blnFirst Then
                strRetVal = strRetVal & "_"
            End If
            If strPartnerId = "" Then
                strRetVal = strRetVal & "Ingen"
            Else
                strRetVal = strRetVal & strPartnerId
                If blnFirst = True Then
                    'Initialize blnFirst ONCE, after that update strPartnerId, and append a "_" if blnFirst = false
                    blnFirst = False
                End If
            End If
        Next
        Return strRetVal
    End Function

    ''' <summary>
    ''' Same joining rules as GetPartnerIDInfoFINN, applied to the AUTODB partner ids.
    ''' </summary>
    Public Function GetPartnerIDInfoAUTODB() As String
        Dim strRetVal As String = ""
        Dim blnFirst As Boolean = True
        Dim KeyValuePair As KeyValuePair(Of String, List(Of String))
        For Each KeyValuePair In Utility_CONFIG.AUTODB_DISTINCT_PARTNERIDS
            Dim strPartnerId As String = KeyValuePair.Key
            If Not blnFirst Then
                strRetVal = strRetVal & "_"
            End If
            If strPartnerId = "" Then
                strRetVal = strRetVal & "Ingen"
            Else
                strRetVal = strRetVal & strPartnerId
                If blnFirst = True Then
                    'Initialize blnFirst ONCE, after that update strPartnerId, and append a "_" if blnFirst = false
                    blnFirst = False
                End If
            End If
        Next
        Return strRetVal
    End Function

End Module
