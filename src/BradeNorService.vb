''' <summary>
''' The Windows service. OnStart runs a new Worker's DoWork on its own thread; OnStop stops it.
''' </summary>
Public Class BradeNorService
    Inherits System.ServiceProcess.ServiceBase

    Private m_objWorker As Worker

    Public Sub New()
        Me.ServiceName = "BradeNor"
    End Sub

    Public Shared Sub Main()
        System.ServiceProcess.ServiceBase.Run(New BradeNorService)
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        Utility_CONFIG.APPLICATION_MODUS = "SERVICE"
        m_objWorker = New Worker
        Dim l_thWorker As New System.Threading.Thread(AddressOf m_objWorker.DoWork)
        l_thWorker.Start()
    End Sub

    Protected Overrides Sub OnStop()
        m_objWorker.StopWork()
    End Sub

End Class
