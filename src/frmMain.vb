' Registers three DLLs silently with regsvr32 when the form loads, then ends the process with a
' status code instead of staying open. An optional first command-line argument names an existing
' log file, which is handed to Log before any logging, and Log appends timestamped lines to it.
' Each regsvr32 exit code is logged, and any nonzero code or exception marks the run as failed.
Imports System.IO

Public Class frmMain
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim args() As String
        Dim result As Boolean = True
        args = System.Environment.GetCommandLineArgs()

        ' args(0) is the program's own path, so a log path can only be in args(1); a path that
        ' does not already exist is ignored and logging stays off.
        If args.Length >= 2 Then
            Dim logFile As String = args(1)
            If File.Exists(logFile) Then
                Log.LogFile = logFile
            End If
        End If

        Try
            Dim dir As String = Application.StartupPath

            Dim dllList() As String = {"ZenvitorScreenCapturing.dll", "ZenvitorScreenCapturingFilter.dll", "ZenvitorVideoMixerFilter.dll"}

            For Each dll As String In dllList
                Dim fullPath As String = Path.Combine(dir, dll)
                Dim p As System.Diagnostics.Process = Nothing
                ' A DLL missing from the startup folder is passed to regsvr32 by bare name,
                ' unquoted, leaving regsvr32 to locate it.
                If File.Exists(fullPath) Then
                    p = System.Diagnostics.Process.Start("regsvr32", String.Format("""{0}"" /s", fullPath))
                Else
                    fullPath = dll
                    p = System.Diagnostics.Process.Start("regsvr32", dll + " /s")
                End If

                'wait process exit
                p.WaitForExit()
                If p IsNot Nothing AndAlso p.HasExited Then
                    Dim exitCode As Integer = p.ExitCode
                    ' A nonzero code marks the run failed but the loop still tries the remaining
                    ' DLLs.
                    If exitCode <> 0 Then
                        result = False
                        Log.e("RepairDLL", "Start", String.Format("Register ""{0}"", exitCode:{1} -> {2}", fullPath, exitCode, False))
                    Else
                        Log.i("RepairDLL", "Start", String.Format("Register ""{0}"", exitCode:{1} -> {2}", fullPath, exitCode, True))
                    End If
                Else
                    Log.e("RepairDLL", "Start", String.Format("Register ""{0}"" -> ** Start process error **", fullPath))

                End If
            Next

        Catch ex As Exception
            ' An exception skips the remaining DLLs and fails the run.
            result = False
            Log.e("RepairDLL", "Start", ex.ToString())
            ' Writes -1 to the console in addition to the log.
            Console.WriteLine(-1)
        Finally
            'exit
            Dim returnCode As Integer = Convert.ToInt16(result)
            ' returnCode is 1 when every registration succeeded and 0 otherwise, because
            ' Convert.ToInt16 maps True to 1 and False to 0; this Finally always runs, so the
            ' process always exits here.
            Log.i("RepairDLL", "Start", String.Format("Register result: {0} ->{1}", returnCode, result))
            Environment.Exit(returnCode)
        End Try
    End Sub
End Class

Public Class Log
    ''' <summary>
    ''' An empty path means WriteLog writes nothing.
    ''' </summary>
    Private Shared _LogFile As String = ""
    Public Shared Property LogFile() As String
        Get
            Return _LogFile

        End Get
        Set(ByVal value As String)
            _LogFile = value

        End Set
    End Property

    ''' <summary>
    ''' Opens the file in append mode and closes it on every call, and swallows any exception, so
    ''' logging never fails the caller.
    ''' </summary>
    Private Shared Sub WriteLog(ByVal type As String, ByVal content As String)
        Dim sw As StreamWriter
        Try
            If LogFile <> "" Then
                sw = New StreamWriter(LogFile, True)
                Dim NowTimeStr As String = Date.Now.ToString("yyyy/MM/dd HH:mm:ss")
                With sw
                    ' Both arguments empty writes a blank line, as newLine does.
                    If type = "" AndAlso content = "" Then
                        .WriteLine(vbCrLf)
                    Else
                        .WriteLine(NowTimeStr + " : " + type + " : " + content)
                    End If
                    .Flush()
                    .Close()
                End With
                sw = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub newLine()
        WriteLog("", "")
    End Sub

    Public Shared Sub w(ByVal content As String)
        WriteLog("WARN", content)
    End Sub

    Public Shared Sub i(ByVal content As String)
        WriteLog("INFO", content)
    End Sub

    Public Shared Sub e(ByVal content As String)
        WriteLog("ERRO", content)
    End Sub

    ''' <summary>
    ''' Prefixes content as "className::funcName: " before writing.
    ''' </summary>
    Public Shared Sub w(ByVal className As String, ByVal funcName As String, ByVal content As String)
        WriteLog("WARN", String.Format("{0}::{1}: {2}", className, funcName, content))
    End Sub

    Public Shared Sub i(ByVal className As String, ByVal funcName As String, ByVal content As String)
        WriteLog("INFO", String.Format("{0}::{1}: {2}", className, funcName, content))
    End Sub

    Public Shared Sub e(ByVal className As String, ByVal funcName As String, ByVal content As String)
        WriteLog("ERRO", String.Format("{0}::{1}: {2}", className, funcName, content))
    End Sub
End Class
