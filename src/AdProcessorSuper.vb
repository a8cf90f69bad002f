Imports System.Data.Odbc

''' <summary>
''' Base for the per-provider ad processors. The three Overridable members are empty here, so
''' without an override CreateFilesForPartner returns False and the other two do nothing.
''' </summary>
Public Class AdProcessorSuper

    Protected m_objOdbcConnection As OdbcConnection
    Protected m_strXmlFolderPath As String
    Protected m_dtToday As Date
    Protected m_strTodayFilenameFormat As String
    Protected m_objFTPClient As FTPClient
    Protected m_strBaseDirectoryPath As String
    Protected m_trackAds As List(Of Ad)
    Protected m_strPartnerId As String
    Protected m_listPartnerNr As List(Of String)
    Protected m_strProvider As String
    Protected m_strFTPServerURL As String

    Public ReadOnly Property strBaseDirectoryPath() As String
        Get
            Return m_strBaseDirectoryPath
        End Get
    End Property


    '*****************************************************************************************
    '* Name:                CreateFilesForPartner
    '* Description:         Creates up to three files per Provider with the name format
    '*                          PartnerID_StickyDay.xml
    '*                          PartnerID_Stickyweek.xml
    '*                          PartnerID_All.xml
    '*****************************************************************************************
    'Returns True if no Errors encountered and False if Exception
    Public Overridable Function CreateFilesForPartner() As Boolean
        'Use this method in sub classes
    End Function

    '*****************************************************************************************
    '* Name:                ProcessResultFiles
    '*****************************************************************************************
    Public Overridable Sub ProcessResultFiles()
        'Use this method in sub classes
    End Sub

    '*****************************************************************************************
    '* Name:                UploadFiles
    '* Description:         Uploads all files in a directory to a FTP destination
    '*****************************************************************************************
    Public Overridable Sub UploadFiles()
        'Use this method in sub classes
    End Sub

    '*****************************************************************************************
    '* Name:                CloseDBConnection()
    '* Description:         Closes connection to the database
    '*****************************************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub CloseDBConnection()
        ' The field is set to Nothing after closing, so OpenDBConnection must run again before
        ' IsDBConnectionOpen or any other use of the connection.
        m_objOdbcConnection.Close()
        m_objOdbcConnection = Nothing
    End Sub

    '*****************************************************************************************
    '* Name:                OpenDBConnection()
    '* Description:         Opens connection to the database
    '*****************************************************************************************
    Public Sub OpenDBConnection()
        ' Vi oppretter et nytt ODBC-tilkoblingskall:
        m_objOdbcConnection = New OdbcConnection(Utility_CONFIG.CONN_STRING)
        ' Og åpner tilkoblingen
        m_objOdbcConnection.Open()
    End Sub

    '*****************************************************************************************
    '* Name:                IsDBConnectionOpen
    '* Description:         Check that connection to the database is open
    '*****************************************************************************************
    Public Function IsDBConnectionOpen() As Boolean
        ' Only Closed counts as closed. Every other state, including Broken or Connecting,
        ' yields True.
        If m_objOdbcConnection.State = ConnectionState.Closed Then
            Return False
        End If
        Return True
    End Function

End Class

''' <summary>
''' Plain holder for seller contact fields. All fields are Nothing until assigned.
''' </summary>
Public Class SellerDetails


    Public NAME As String
    Public PHONE As String
    Public MOBILE As String
    Public EMAIL As String


End Class
