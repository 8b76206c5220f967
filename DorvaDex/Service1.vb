Imports System.ServiceProcess
Imports System.IO

''' <summary>
''' Runs as a Windows service that polls on a 30-second timer: Main hands one instance to the
''' service control manager, OnStart and OnStop switch the timer, and each tick deletes stale
''' Running_ marker files from the integration InputFiles folder, recounts the rest and starts the
''' batch job when few remain.
''' </summary>
Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'UserService overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one Service may run within a Service Application
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}

        ' Blocks until every service in the array has stopped, while the service control manager
        ' drives OnStart and OnStop.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ' Required by the Service Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer. 
    ' Do not modify it using the code editor.
    Friend WithEvents Timer1 As System.Timers.Timer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Try
            Me.Timer1 = New System.Timers.Timer
            CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Timer1
            '
            Me.Timer1.Enabled = True
            Me.Timer1.Interval = 30000
            '
            'Service1
            '
            Me.ServiceName = "Service1"
            CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()
        Catch ex As Exception

        End Try
        

    End Sub

#End Region

    ' Service OnStart event handler
    Protected Overloads Overrides Sub OnStart(ByVal args() As String)
        Try
            Timer1.Enabled = True
        Catch ex As Exception

        End Try

    End Sub

    ' Service OnStop event handler
    Protected Overloads Overrides Sub OnStop()
        Try
            Timer1.Enabled = False
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Timer1_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed

        Dim strFile As String
        Dim ProcessId As Integer

        ' Any exception in a tick is caught and discarded, so the timer keeps firing and the next
        ' tick tries again.
        Try
            Dim Pathway As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles)

            '_-_-_-_-_-_-_-_Trying to Remove Old Files_-_-_-_-_-_-_-_-_

            Dim Working_Path As String = Pathway & "\DorvaDex\DorvaDex Integration"
            Dim Pattern As Object
            Dim NAME As Object
            Pattern = Working_Path & "\InputFiles\Running_*.*"

            ' Dir with a pattern starts a new enumeration, each argument-less Dir() returns the
            ' next match, and an empty string ends the loop.
            NAME = Dir(CStr(Pattern))
            Do While NAME <> ""
                strFile = Working_Path & "\InputFiles\" & NAME

                Dim oFile As New System.IO.FileInfo(strFile)

                ' The difference is in whole hours, so a marker last written 4 hours ago gives 4
                ' and is deleted, while one at 3 hours stays.
                Dim hours As Long = DateDiff(DateInterval.Hour, oFile.LastWriteTime, Now())
                If hours > 3 Then
                    Try
                        Kill(strFile)
                    Catch ex As Exception

                    End Try
                End If

                NAME = Dir()
            Loop

            ' Restarting Dir counts only the markers left after the deletions.
            NAME = Dir(CStr(Pattern))
            Dim Num As Integer = 0
            Do While NAME <> ""
                Num = Num + 1
                NAME = Dir()
            Loop


            ' With 0, 1 or 2 markers left the batch file starts, quoted because its path has
            ' spaces and hidden by AppWinStyle.Hide; with 3 or more nothing starts.
            If Num < 3 Then
                '_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_-_
                ProcessId = Shell("""" & Working_Path & "\Batch\Batch_FS_Service.bat" & """", AppWinStyle.Hide)

            End If

        Catch ex As Exception

        End Try

    End Sub
End Class
