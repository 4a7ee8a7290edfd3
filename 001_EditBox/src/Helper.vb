''' <summary>
''' State shared by Connect and the edit box, and the add-in's log.
''' </summary>
Public Module Helper

    ''' <summary>Word's application object, kept by Connect.OnConnection.</summary>
    Public wordApp As Word.Application

    ''' <summary>Editor's usage output; its draft output, "DRAFT Output.txt", lies beside it.</summary>
    Public DocFilePath As String = Path.GetTempPath() & "USAGE Output.txt"

    ''' <summary>True while the edit box is open.</summary>
    Public ApplicationOpen As Boolean = False

    ''' <summary>True once the edit box has gone past its last entry.</summary>
    Public EndOfFile As Boolean = False

    ''' <summary>The number of edits made in the edit box.</summary>
    Public Counter As Integer = 0

    ''' <summary>
    ''' Appends a time-stamped line to the log in the temp folder. Logging never stops the add-in.
    ''' </summary>
    Public Sub WriteLog(ByVal message As String)
        Try
            File.AppendAllText(Path.GetTempPath() & "EditBox_Log.txt", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "  " & message & vbCrLf)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Deletes both output files when Counter is positive, then sets Counter back to 0.
    ''' </summary>
    Public Sub DeleteOutputFile()
        If Counter > 0 Then
            Try
                WriteLog("Deleting output files.")
                File.Delete(DocFilePath)
                File.Delete(Path.GetTempPath() & "DRAFT Output.txt")
            Catch ex As Exception
                WriteLog("Error occured while deleting output files " & ex.Message)
            End Try
            Counter = 0
        End If
    End Sub

End Module
