' Pairs one partner ID with an ad processor for FINN, AUTODB or ZETT and drives it through two
' phases that Worker calls with a wait in between. CreateAndUploadFilesForPartner builds the
' files, zips the processor's base directory and uploads. ProsessResultFilesForPartner then
' reopens the database and processes the result files. Flags carry state between the phases:
' results are processed only if files were created and no exception occurred, and any exception is
' logged and rethrown to the caller.
Imports System.Web.Mail
Imports System.Collections.Generic

Public Class RUN

    Private m_bOK As Boolean = True
    Private m_bFilesCreated As Boolean = False
    Private m_objAdProsessor As AdProcessorSuper = Nothing
    Private m_objZipFileCreator As New ZipFileCreator
    Private m_strPartnerIdForThisRun As String
    Private m_listPartnerNr As List(Of String)
    Private m_strWhere As String

    ''' <summary>
    ''' The destination string chooses the processor; any value other than FINN, AUTODB or ZETT
    ''' leaves m_objAdProsessor as Nothing and skips the partner ID check.
    ''' </summary>
    Sub New(ByVal p_strRunPartnerId As String, ByVal p_listPartnerNr As List(Of String), ByVal p_strWhere As String)

        m_strPartnerIdForThisRun = p_strRunPartnerId
        m_listPartnerNr = p_listPartnerNr
        m_strWhere = p_strWhere

        If p_strWhere = "FINN" Then

            m_objAdProsessor = New FINN_A(m_strPartnerIdForThisRun, p_listPartnerNr)
            Utility_ADS_GENERAL.CheckPartnerId(p_strWhere)

        ElseIf p_strWhere = "AUTODB" Then

            m_objAdProsessor = New AUTODB_A(m_strPartnerIdForThisRun, p_listPartnerNr)
            Utility_ADS_GENERAL.CheckPartnerId(p_strWhere)

        ElseIf p_strWhere = "ZETT" Then

            m_objAdProsessor = New ZETT_A(m_strPartnerIdForThisRun, p_listPartnerNr)
            Utility_ADS_GENERAL.CheckPartnerId(p_strWhere)

        End If

    End Sub

    '-------------------------------------------------------------------------------
    '----CREATE RESULT FILES FOR PARTNER
    '-------------------------------------------------------------------------------

    Sub CreateAndUploadFilesForPartner()

        Utility_LOG.Log("--------" & m_strWhere & ":  RUN CreateAndUploadFilesForPartner for: " & m_strPartnerIdForThisRun.ToUpper, Nothing)
        Try

            ' The result is kept in m_bFilesCreated because Worker reads it through bFilesCreated
            ' to decide whether to wait for and process result files.
            m_bFilesCreated = m_objAdProsessor.CreateFilesForPartner()

            If m_bFilesCreated Then

                ' The connection is closed before zipping and uploading and is reopened only in
                ' ProsessResultFilesForPartner, after Worker's wait.
                m_objAdProsessor.CloseDBConnection()

                Utility_LOG.Log("----------" & m_strWhere & ": Starting CreateZipFile", Nothing)
                m_objZipFileCreator.CreateZipFile(m_objAdProsessor.strBaseDirectoryPath)

                Utility_LOG.Log("----------" & m_strWhere & ": Starting UploadFiles", Nothing)
                m_objAdProsessor.UploadFiles()

            Else

                Utility_LOG.Log("--------" & m_strWhere & ":  INFO No files created for partner: " & m_strPartnerIdForThisRun.ToUpper, Nothing)

            End If

        Catch ex As Exception
            ' The rethrow leaves m_bOK False, so the later result phase is skipped; in Worker the
            ' exception ends the current pass together with the remaining runs of that pass.
            Utility_LOG.Log("--------" & m_strWhere & ":  Exception caught in CreateAndUploadFilesForPartner - throwing exception", ex)
            m_bOK = False
            Throw
        End Try


        If m_bOK Then
            Utility_LOG.Log("--------" & m_strWhere & ":  CreateAndUploadFilesForPartner finished for partner: " & m_strPartnerIdForThisRun.ToUpper, Nothing)
        End If


    End Sub

    '-------------------------------------------------------------------------------
    '----PROSESS RESULT FILES FOR PARTNER
    '-------------------------------------------------------------------------------
    Sub ProsessResultFilesForPartner()

        Try

            ' Both flags must hold: files were created in the first phase and neither phase
            ' recorded an exception.
            If m_bFilesCreated And m_bOK = True Then

                m_objAdProsessor.OpenDBConnection()
                Utility_LOG.Log("--------" & m_strWhere & ": RUN Result_ProcessFiles for partner " & m_strPartnerIdForThisRun, Nothing)
                'Result_ProcessFiles in AdProsessor class
                m_objAdProsessor.ProcessResultFiles()

                'Finished
                m_objAdProsessor.CloseDBConnection()
                ' Releasing both objects means each RUN serves a single pass; Worker builds fresh
                ' RUN objects on every loop.
                m_objZipFileCreator = Nothing
                m_objAdProsessor = Nothing

            End If

        Catch ex As Exception
            Utility_LOG.Log("--------" & m_strWhere & ":  Exception caught in ActionAdsForPartner - throwing exception", ex)
            m_bOK = False
            Throw
        End Try


        If m_bOK Then
            Utility_LOG.Log("--------" & m_strWhere & ":  ProsessResultFilesForPartner finished for partner: " & m_strPartnerIdForThisRun.ToUpper, Nothing)
        End If

    End Sub


    '----PROPERTIES--------------------------------------------------------
    ReadOnly Property bFilesCreated() As Boolean
        Get
            ' Stays False until CreateFilesForPartner returns True, so it is also False when that
            ' call throws.
            Return m_bFilesCreated
        End Get
    End Property

    ReadOnly Property strWhere() As String
        Get
            Return m_strWhere
        End Get
    End Property

    ReadOnly Property strPartnerIdForThisRun() As String
        Get
            Return m_strPartnerIdForThisRun
        End Get
    End Property


End Class
