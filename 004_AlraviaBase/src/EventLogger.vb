Imports System.IO
Imports System.Configuration.ConfigurationElementCollection
Public Class EventLogger
    Private Shared ReadOnly log_lock As New Object
    Public Shared Sub Write(ByVal message As String, ByVal source As Object, Optional ByVal is_exception As Boolean = False)
        ' Exceptions are written even when logging is turned off.
        If Globals.Settings.EnableLogging Or is_exception Then
            Dim log_dir As String = Globals.Settings.LogFileDirectory

            If Not log_dir.EndsWith(Path.DirectorySeparatorChar) Then log_dir &= Path.DirectorySeparatorChar
            ' One file per local calendar day; exception entries go to a separate file with an
            ' "_errors" suffix for the same day.
            Dim logfile_name As String = Date.Now.ToString("yyyy\-MM\-dd")
            If is_exception Then logfile_name &= "_errors"
            logfile_name = log_dir & logfile_name & ".txt"

            ' Opened in append mode, so earlier entries for the day are kept. Writers take turns,
            ' because a second open of the file fails while another writer holds it.
            SyncLock log_lock
                Using sw As New StreamWriter(logfile_name, True)
                    sw.WriteLine(DateTime.Now & vbTab & message & vbTab & source.ToString())
                End Using
            End SyncLock
        End If
    End Sub
End Class
