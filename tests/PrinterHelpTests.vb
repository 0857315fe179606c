''' <summary>
''' cav6printerhelp.exe run as users run it: a copy in a lower-case folder of the test's own, so
''' that its log lands beside it, and a printers file of its own for WMI's stand-in.
''' </summary>
Public Class PrinterHelpTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance copies the helper and stubs.dll into a fresh temporary folder, runs the
    ''' helper there with WMI_PRINTERS_FILE pointed at its own printers file, then checks the done
    ''' file, the printers file or caprintlog.txt; Dispose deletes the folder and everything in it.
    ''' The "n" format writes the Guid as lower-case hex digits without hyphens.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "cav6" & Guid.NewGuid().ToString("n"))
    Private ReadOnly printers As String = Path.Combine(folder, "printers.txt")
    Private ReadOnly done As String = Path.Combine(folder, "done.txt")

    Public Sub New()
        Directory.CreateDirectory(folder)
        For Each name As String In {"cav6printerhelp.exe", "stubs.dll"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(folder, name))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    Private Function Run(ByVal ParamArray switches() As String) As String
        Dim info As New ProcessStartInfo(Path.Combine(folder, "cav6printerhelp.exe"), String.Join(" ", switches))
        ' Environment variables set on the ProcessStartInfo reach the child process only when the
        ' shell is not used.
        info.UseShellExecute = False
        info.EnvironmentVariables("WMI_PRINTERS_FILE") = printers
        Using p As Process = Process.Start(info)
            p.WaitForExit()
        End Using
        Return File.ReadAllText(Path.Combine(folder, "caprintlog.txt"))
    End Function

    <Theory>
    <InlineData("-action:prn_install")>
    <InlineData("-ACTION:prn_setup")>
    Public Sub InstallKeepsPrintedJobsOnMarkedPrintersAndWritesOkXps(ByVal action As String)
        ' Only the line whose printer name holds ELVANIX is expected to turn from False to True.
        File.WriteAllLines(printers, {"Office ELVANIX queue|False", "Plain queue|False"})
        Run(action, "-done:" & done)
        Assert.Equal("OK:XPS", File.ReadAllText(done))
        Assert.Equal({"Office ELVANIX queue|True", "Plain queue|False"}, File.ReadAllLines(printers))
    End Sub

    ''' <summary>
    ''' PRN_INSTALL counts as unknown, so the action value is matched case-sensitively, while
    ''' -ACTION above shows that the switch name is not.
    ''' </summary>
    <Theory>
    <InlineData("prn_uninstall")>
    <InlineData("PRN_INSTALL")>
    Public Sub UninstallAndUnknownActionsWriteNoDoneFileButLogTheRun(ByVal action As String)
        Dim log As String = Run("-action:" & action, "-done:" & done)
        Assert.False(File.Exists(done))
        Assert.Contains(": " & action & vbLf, log)
        Assert.EndsWith(": End", log.TrimEnd())
    End Sub

End Class
