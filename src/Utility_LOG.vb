''' <summary>
''' The service log: one line per call in BradeNor.log in the program folder, and the same on the
''' console.
''' </summary>
Public Module Utility_LOG

    Private ReadOnly m_objLock As New Object

    ''' <summary>
    ''' The line starts with the date and time. With an exception its message and stack trace
    ''' follow. A failure to write is swallowed, so logging never throws.
    ''' </summary>
    Public Sub Log(ByVal p_strText As String, Optional ByVal p_ex As Exception = Nothing)
        Try
            Dim strLine As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & p_strText
            If p_ex IsNot Nothing Then
                strLine = strLine & " EXCEPTION: " & p_ex.Message & Environment.NewLine & p_ex.StackTrace
            End If
            SyncLock m_objLock
                Console.WriteLine(strLine)
                My.Computer.FileSystem.WriteAllText(Utility_GENERAL.GetMyDir() & "\BradeNor.log", strLine & Environment.NewLine, True)
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

End Module
