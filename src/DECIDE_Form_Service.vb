Imports System.Web.HttpServerUtility
Imports System.Data.Odbc
Imports Microsoft.Win32

Module DECIDE_Form_Service

    ''' <summary>
    ''' Returns True if any installed service is named exactly BradeNor, regardless of its status.
    ''' </summary>
    Public Function IsAppRunningAsService() As Boolean

        Dim b_bRes As Boolean = False

        ' Without a service control manager (Mono) GetServices throws, and no service is installed.
        Try
            For Each o_svc As System.ServiceProcess.ServiceController In System.ServiceProcess.ServiceController.GetServices()
                If o_svc.ServiceName = "BradeNor" Then
                    b_bRes = True
                End If
            Next
        Catch ex As NotImplementedException
        End Try

        Return b_bRes

    End Function


End Module
