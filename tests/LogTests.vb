Imports System.IO
Imports Xunit

Public Class LogTests
    ''' <summary>
    ''' Matches the yyyy/MM/dd HH:mm:ss stamp and the " : " that WriteLog puts before the level.
    ''' </summary>
    Private Const Stamp As String = "^\d{4}/\d{2}/\d{2} \d{2}:\d{2}:\d{2} : "

    <Fact>
    Public Sub AppendsEachLevelAndFormatToTheLogFile()
        Dim logPath As String = Path.GetTempFileName()
        Try
            Log.LogFile = logPath
            Log.w("one")
            Log.i("two")
            Log.e("three")
            Log.i("Cls", "Fn", "four")
            ' newLine writes vbCrLf through WriteLine, so it adds two empty lines, which is why
            ' the last entry is read from the end rather than at index 5.
            Log.newLine()
            Log.e("Cls", "Fn", "five")
            Dim lines() As String = File.ReadAllLines(logPath)
            Assert.Matches(Stamp & "WARN : one$", lines(0))
            Assert.Matches(Stamp & "INFO : two$", lines(1))
            Assert.Matches(Stamp & "ERRO : three$", lines(2))
            Assert.Matches(Stamp & "INFO : Cls::Fn: four$", lines(3))
            Assert.Equal("", lines(4))
            Assert.Matches(Stamp & "ERRO : Cls::Fn: five$", lines(lines.Length - 1))
        Finally
            ' LogFile is shared state, so it is cleared for any later test.
            Log.LogFile = ""
            File.Delete(logPath)
        End Try
    End Sub

    <Fact>
    Public Sub WritesNothingWithoutALogFile()
        Dim logPath As String = Path.GetTempFileName()
        Try
            Log.LogFile = logPath
            ' Clearing a path that was set shows that an empty LogFile turns every call into a
            ' no-op.
            Log.LogFile = ""
            Log.i("Cls", "Fn", "nothing")
            Log.newLine()
            Assert.Equal(0L, New FileInfo(logPath).Length)
        Finally
            File.Delete(logPath)
        End Try
    End Sub
End Class
