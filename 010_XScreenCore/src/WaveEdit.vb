' Opens a wave file for editing and can delete it afterwards. EditWav chooses the route. When no
' external editor is configured, a modal in-process dialog is used on the calling thread, and only
' if the audio control is MediaSuite. Otherwise a thread-pool task starts the external program and
' waits for it to exit. In both routes the file is deleted only after editing finishes, never
' while the editor is open.
Imports System.Threading
Imports PhoneBOX.Audio
Imports PhoneBOX.Audio.MediaSuite
Imports VelroTo.Common
Imports VelroTo.Common.Log
Imports System.IO

Public Class WaveEdit

    Public Sub New()
    End Sub

    ''' <summary>
    ''' QueueUserWorkItem passes one state object, so the file name and the delete flag travel
    ''' together in this holder.
    ''' </summary>
    Private Class EditParams
        Public ReadOnly FileName As String
        Public ReadOnly DeleteAtEnd As Boolean
        Public Sub New(ByVal fileName As String, ByVal deleteAtEnd As Boolean)
            MyBase.New()
            Me.FileName = fileName
            Me.DeleteAtEnd = deleteAtEnd
        End Sub
    End Class

    Public Shared Sub EditWav(ByVal fileName As String, ByVal deleteAtEnd As Boolean)

        ' On the external route the cursor goes back to default right after queuing, not when the
        ' editor exits.
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' With no external editor and a non-MediaSuite audio control, nothing runs and the file is
        ' not deleted, even when deleteAtEnd is set.
        If String.IsNullOrEmpty(ExternalEditor) Then
            If (Globals.AudioControl.Type = AudioControl.AudioControlType.MediaSuite) Then
                WaveEdit.EditWavMediaSuite(fileName, deleteAtEnd)
            End If
        Else
            ThreadPool.QueueUserWorkItem(AddressOf EditWavExternal, New EditParams(fileName, deleteAtEnd))
        End If
        Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' The outer Finally deletes the file whether the dialog closed normally or construction threw.
    ''' </summary>
    Private Shared Sub EditWavMediaSuite(ByVal tempFn As String, ByVal deleteAtEnd As Boolean)
        Try
            Dim dlg As Windows.Forms.Form
            Try
                Log.General.WriteLine("Editing file '{0}'", tempFn)
                Dim ac As AudioControlMediaSuite = CType(Globals.AudioControl, AudioControlMediaSuite)
                Dim playbackDevice As String

                Log.General.WriteLine("Global playback device - " + EditorPlaybackDevice)
                ' A configured EditorPlaybackDevice is used; otherwise an empty string goes to the
                ' player as is.
                If String.IsNullOrEmpty(EditorPlaybackDevice) Then
                    Log.General.WriteLine("Playback device set to use passed in value")
                    playbackDevice = String.Empty
                Else
                    Log.General.WriteLine("Playback device set to use global playback device")
                    playbackDevice = EditorPlaybackDevice
                End If
                Log.General.WriteLine("Editor playback device set - " + playbackDevice)

                ' The two flavours differ only in the second argument, 16 or 24. Any other flavour
                ' throws NotSupportedException, which still deletes the file and then reaches the
                ' caller.
                Select Case ApplicationFlavour
                    Case IApplicationType.FunctionalityFlavour.SoloFlavour
                        dlg = New DialogWaveEdit(tempFn, 16, 48000, 2, _
                                                 New WaveEditPlayerMediaSuite(playbackDevice, 0, ac.WaveOutMaxBufferSize, ac.WaveOutPrequeue, ac.AsioDriver))
                    Case IApplicationType.FunctionalityFlavour.XScreenFlavour
                        dlg = New DialogWaveEdit(tempFn, 24, 48000, 2, _
                                                 New WaveEditPlayerMediaSuite(playbackDevice, 0, ac.WaveOutMaxBufferSize, ac.WaveOutPrequeue, ac.AsioDriver))
                    Case Else
                        Throw New NotSupportedException
                End Select
                Log.General.WriteLine("Editor created")
            Finally
            End Try
            ' A dialog that is already disposed is not shown, but it is still disposed below.
            If Not dlg.IsDisposed Then
                Log.General.WriteLine("Showing editor")
                dlg.ShowDialog()
            End If
            dlg.UseWaitCursor = False
            dlg.Dispose()
        Finally
            If deleteAtEnd Then File.Delete(tempFn)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on a thread pool thread. ExternalEditorArguments is a format string in which {0}
    ''' becomes the file name.
    ''' </summary>
    Private Shared Sub EditWavExternal(ByVal state As Object)
        Dim editParams As EditParams = DirectCast(state, EditParams)
        Try
            Cursor.Current = Cursors.WaitCursor
            Using editorApp As New Process
                editorApp.StartInfo.FileName = ExternalEditor
                editorApp.StartInfo.Arguments = String.Format(ExternalEditorArguments, editParams.FileName)
                Log.General.WriteLine("External editing App:'{0}' Args:'{1}'", editorApp.StartInfo.FileName, editorApp.StartInfo.Arguments)
                editorApp.Start()
                editorApp.WaitForExit()
            End Using
        Catch ex As Exception
            ' A start or wait failure is shown to the user and logged, and the Finally block still
            ' attempts the delete.
            BBMessageBox.Show(ex.Message, My.Resources.EditorFailedToOpenErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Log.General.WriteError(ex.ToString())
        Finally
            If editParams.DeleteAtEnd Then
                ' Retries the delete until it succeeds, the file is gone, or an error other than
                ' IOException occurs. Each pass waits 10 s, and a locked file adds 50 s, so
                ' attempts fall at about 10 s, 70 s, 130 s and so on after the editor exits.
                While True
                    Try
                        Thread.Sleep(10 * 1000)
                        Dim fi As New FileInfo(editParams.FileName)
                        If fi.Exists Then
                            File.Delete(editParams.FileName)
                        End If
                        Exit While
                    Catch ex As IOException
                        Log.General.WriteVerbose("File still locked deleting temp file {0}", editParams.FileName)
                        Thread.Sleep(50 * 1000)
                    Catch ex As Exception
                        Log.General.WriteWarning("Failed to delete temp file {0} - {1}", editParams.FileName, ex.Message)
                        Exit While
                    End Try
                End While
            End If
            Cursor.Current = Cursors.Default
        End Try
    End Sub


End Class
