' Entry point that keeps XScreen to one instance across all user sessions, applies the configured
' UI culture, installs global exception handlers and runs FormMainXScreen. A second instance waits
' up to three seconds for the named mutex, then brings the running instance to the front and
' exits. When the main form closes, the mutex is released. If the settings dialog set
' Globals.SignalRestart, the application then relaunches itself.
Imports System.Threading
Imports VelroTo.Common
Imports VelroTo.Common.Settings
Imports XScreen.Core

Module main

    <STAThread()>
    Public Sub Main()
        ' The Global prefix makes the mutex span all user sessions. No initial ownership is
        ' requested, so WaitOne is the single acquisition that ReleaseMutex undoes.
        Dim appMutex As New Mutex(False, "Global\XScreen")
        Try
            ' The 3000 ms wait gives a closing instance time to release the mutex. The early
            ' Return comes before the Try/Finally below, so a mutex that was never acquired is
            ' never released.
            If Not appMutex.WaitOne(3000, False) Then
                BringAppToFront.BringOtherInstanceToFront()
                Application.Exit()
                Return
            End If
        Catch ex As AbandonedMutexException
            ' An abandoned mutex is still acquired by this wait, so startup continues and the
            ' Finally releases it.
            Trace.WriteLine("Previous instance of XScreen appears to not have closed properly")
        End Try

        Try
            Log.CreateInstance()
            ' An empty or missing language keeps the system culture. A name that is not a valid
            ' culture makes CreateSpecificCulture throw before the form is shown.
            Dim language As String = IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "language", "")
            If Not String.IsNullOrEmpty(language) Then
                Application.CurrentCulture = Globalization.CultureInfo.CreateSpecificCulture(language)
                Thread.CurrentThread.CurrentUICulture = Application.CurrentCulture
                Thread.CurrentThread.CurrentCulture = Application.CurrentCulture
            End If
            AddHandler Application.ThreadException, AddressOf Application_ThreadException
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf AppDomain_UnhandledException
            ' Must run before any window is created. CatchException sends UI-thread exceptions to
            ' Application_ThreadException instead of the default dialog.
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
            Application.EnableVisualStyles()
            Application.DoEvents()
            Using mainForm As New FormMainXScreen
                mainForm.Text = "XScreen"
                Application.Run(mainForm)
            End Using
            ' The log is closed only when Run returns normally; an exception skips this step and
            ' goes straight to the Finally.
            Log.CloseInstance()
        Finally
            Try
                If appMutex IsNot Nothing Then
                    ' The mutex is released before Restart so the new process can take it within
                    ' its three-second wait. Errors here are swallowed so they do not hide an
                    ' exception from the main block.
                    appMutex.ReleaseMutex()
                End If
                If Globals.SignalRestart Then
                    Application.Restart()
                End If
            Catch ex As Exception
            End Try
        End Try
    End Sub

    Private Sub Application_ThreadException(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        Try
            Log.General.WriteError("Thread exception - {0}", e.Exception.ToString)
        Catch ex As Exception
            ' If logging itself fails, the original exception is shown to the user instead.
            BBMessageBox.Show(e.Exception.ToString & " (Failed to log - " & ex.Message, Application.ProductName & " - THREAD EXCEPTION", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    Private Sub AppDomain_UnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Try
            ' Thread aborts are ignored. Other exceptions are appended to "<AssemblyName>
            ' Fatal.log" under the log's common data folder and shown with ServiceNotification,
            ' which puts the box on the active desktop.
            If TypeOf e.ExceptionObject Is ThreadAbortException Then Return
            Dim message As String = String.Format("{0} - AppDomain Unhandled exception - {1}, Is terminating: {2}", Now, e.ExceptionObject, e.IsTerminating)
            My.Computer.FileSystem.WriteAllText(Log.CommonApplicationData & "\" & My.Application.Info.AssemblyName & " Fatal.log", message & vbCrLf & vbCrLf, True)
            BBMessageBox.Show(message, My.Application.Info.AssemblyName & " - AppDomain UNHANDLED EXCEPTION", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.ServiceNotification)
        Catch ex As Exception
            ' A plain MessageBox is the last resort when the file write or BBMessageBox fails.
            MessageBox.Show(e.ExceptionObject.ToString & " (Failed to log - " & ex.Message, My.Application.Info.AssemblyName & " - AppDomain UNHANDLED EXCEPTION")
        End Try
    End Sub

End Module
