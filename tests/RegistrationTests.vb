Imports System.Diagnostics
Imports System.IO
Imports Xunit

' Starts the built TalleTro.exe as its own process: frmMain_Load ends it with Environment.Exit.
Public Class RegistrationTests
    Implements IDisposable

    Private Shared ReadOnly BuiltDir As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Four levels up from the build output; holds the DLL files and the regsvr32 that the runs put
    ''' on PATH.
    ''' </summary>
    Private Shared ReadOnly Stubs As String = Path.GetFullPath(Path.Combine(BuiltDir, "..", "..", "..", "..", "stubs"))
    Private Shared ReadOnly Dlls() As String = {"ZenvitorScreenCapturing.dll", "ZenvitorScreenCapturingFilter.dll", "ZenvitorVideoMixerFilter.dll"}
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(Dir)
        ' Copying the exe makes Application.StartupPath this folder, so only DLLs copied here take
        ' the quoted full-path branch.
        For Each name As String In {"TalleTro.exe", "TalleTro.exe.config"}
            File.Copy(Path.Combine(BuiltDir, name), Path.Combine(Dir, name))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    ' Runs TalleTro.exe with the given placeholders beside it; returns its exit code and log text.
    Private Function Run(dllsBeside As IEnumerable(Of String), Optional logExists As Boolean = True, Optional withRegsvr32 As Boolean = True) As (Code As Integer, Log As String)
        For Each dll As String In dllsBeside
            File.Copy(Path.Combine(Stubs, dll), Path.Combine(Dir, dll))
        Next
        Dim logPath As String = Path.Combine(Dir, "run.log")
        ' frmMain accepts args(1) only if that file already exists, so an empty one is made first.
        If logExists Then File.WriteAllText(logPath, "")
        Dim psi As New ProcessStartInfo("/usr/bin/mono", String.Format("""{0}"" ""{1}""", Path.Combine(Dir, "TalleTro.exe"), logPath))
        psi.UseShellExecute = False
        psi.WorkingDirectory = Dir
        ' Putting Stubs first on PATH lets regsvr32 resolve there; an empty PATH makes
        ' Process.Start throw instead.
        psi.EnvironmentVariables("PATH") = If(withRegsvr32, Stubs & ":" & Environment.GetEnvironmentVariable("PATH"), "")
        ' RegistersAllThreeAndExitsWithOne reads this file back, expecting the full path of each
        ' DLL in registration order.
        psi.EnvironmentVariables("REGSVR32_REGISTRY") = Path.Combine(Dir, "registry")
        Using p As Process = Process.Start(psi)
            ' The timeout fails the test rather than letting it hang.
            Assert.True(p.WaitForExit(60000))
            ' Nothing marks a log that was never created.
            Return (p.ExitCode, If(File.Exists(logPath), File.ReadAllText(logPath), Nothing))
        End Using
    End Function

    <Fact>
    Public Sub RegistersAllThreeAndExitsWithOne()
        Dim r = Run(Dlls)
        ' Success is 1, not 0, because Convert.ToInt16(True) becomes the exit code.
        Assert.Equal(1, r.Code)
        For Each dll As String In Dlls
            Assert.Contains(" : INFO : RepairDLL::Start: Register """ & Path.Combine(Dir, dll) & """, exitCode:0 -> True", r.Log)
        Next
        Assert.EndsWith(" : INFO : RepairDLL::Start: Register result: 1 ->True" & Environment.NewLine, r.Log)
        Assert.Equal(Dlls.Select(Function(d) Path.Combine(Dir, d)), File.ReadAllLines(Path.Combine(Dir, "registry")))
    End Sub

    <Fact>
    Public Sub AMissingDllFailsTheRun()
        Dim r = Run(Dlls.Take(2))
        Assert.Equal(0, r.Code)
        ' With the DLL absent, frmMain swaps fullPath for the bare name, so the log shows no
        ' directory; exit code 3 clears result, giving exit 0.
        Assert.Contains(" : ERRO : RepairDLL::Start: Register ""ZenvitorVideoMixerFilter.dll"", exitCode:3 -> False", r.Log)
        Assert.EndsWith("Register result: 0 ->False" & Environment.NewLine, r.Log)
    End Sub

    <Fact>
    Public Sub AMissingLogFileIsNotCreated()
        Dim r = Run(Dlls, logExists:=False)
        Assert.Equal(1, r.Code)
        Assert.Null(r.Log)
    End Sub

    <Fact>
    Public Sub AFailedStartOfRegsvr32FailsTheRun()
        Dim r = Run(Dlls, withRegsvr32:=False)
        Assert.Equal(0, r.Code)
        ' The exception stops the loop at the first DLL; the Catch logs ex.ToString() and Finally
        ' still exits with 0.
        Assert.Contains(" : ERRO : RepairDLL::Start: System.ComponentModel.Win32Exception", r.Log)
        Assert.EndsWith("Register result: 0 ->False" & Environment.NewLine, r.Log)
    End Sub
End Class
