Imports System.Diagnostics
Imports Xunit
Imports Zappy400

''' <summary>Zappy400's start-up options, Home, Instructions, Exit and Restart.</summary>
Public Class Zappy400StartTests
    ''' <summary>
    ''' The test assembly's base directory holds Zappy400.exe and MR320.txt, and the tests create or
    ''' delete ZPRS422.TXT and MR310.INF there.
    ''' </summary>
    Private Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory

    <Fact>
    Public Sub Zprs422ReplacesTheAddressListAndRestoresTheSavedIndex()
        Dim file As String = IO.Path.Combine(Bin, "ZPRS422.TXT")
        ' Only the two entries between the ";" line and the blank line are expected in the list.
        ' The comment line is skipped, and nothing after the blank line is read.
        IO.File.WriteAllLines(file, {"; line addresses", "10 - Line A", "11 - Line B", "", "12 - after the blank line"})
        Try
            ' The saved index is set before the form is created, so the form must restore it at
            ' start.
            Zappy400.My.MySettings.Default.RS422Index = 1
            Dim f As New frmZappy400
            f.Show()
            Assert.Equal({"10 - Line A", "11 - Line B"}, f.cbSerialAddr.Items.Cast(Of String))
            Assert.Equal(1, f.cbSerialAddr.SelectedIndex)
            ' Index 1 selects "11 - Line B", and the number before " - " becomes DeviceAddress.
            ' Selecting index 0 gives 10.
            Assert.Equal(11, Zappy400.My.MySettings.Default.DeviceAddress)
            f.cbSerialAddr.SelectedIndex = 0
            Assert.Equal(10, Zappy400.My.MySettings.Default.DeviceAddress)
            f.Dispose()
        Finally
            IO.File.Delete(file)
            ' Settings are put back in Finally so that later tests start from index 0 and address
            ' 234.
            Zappy400.My.MySettings.Default.RS422Index = 0
            Zappy400.My.MySettings.Default.DeviceAddress = 234
        End Try
    End Sub

    <Fact>
    Public Sub HomeShowsTheSplashAndTheConnectPanelAndInstructionsTheirFile()
        Dim f As New frmZappy400
        f.Show()
        ClickToolbar(f.tbrMain, "Instructions")
        Dim i As uctrlInstructions = f.Controls.OfType(Of uctrlInstructions).First
        Assert.True(i.Visible)
        Assert.Contains("Choose the connection", i.txtInstructions.Text)
        ClickToolbar(f.tbrMain, "Home")
        Assert.False(i.Visible)
        Assert.True(f.Controls.OfType(Of SplashScreen).First.Visible)
        Assert.True(f.gbSelectConnection.Visible)
        ' Child index 0 puts the connection panel at the front of the z-order.
        Assert.Equal(0, f.Controls.GetChildIndex(f.gbSelectConnection))
        Assert.StartsWith("ZAPPY - Encoder Setup", f.Text)
        f.Dispose()
    End Sub

    ''' <summary>Runs xdotool on the test's screen and returns what it printed.</summary>
    Private Shared Function Xdo(ByVal Args As String) As String
        ' UseShellExecute must be False for output to be redirected. Reading to the end before
        ' WaitForExit keeps a full output pipe from blocking the tool.
        Dim p As Process = Process.Start(New ProcessStartInfo("xdotool", Args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim out As String = p.StandardOutput.ReadToEnd
        p.WaitForExit()
        Return out.Trim
    End Function

    ''' <summary>Clicks at a point of the window of Zappy400's process Pid, as a user does.</summary>
    Private Shared Sub ClickWindow(ByVal Pid As Integer, ByVal X As Integer, ByVal Y As Integer)
        ' --sync waits until a window of that process named ZAPPY exists, and the first id printed
        ' is used if several match. The pause gives the window time to become ready for input.
        Dim w As String = Xdo("search --sync --pid " & Pid & " --name ZAPPY").Split(CChar(vbLf)).First
        Threading.Thread.Sleep(1500)
        Xdo("mousemove --window " & w & " " & X & " " & Y & " click 1")
    End Sub

    Private Shared Function StartProgram(ByVal Home As String, ByVal Args As String) As Process
        ' HOME is pointed at the test's temporary directory, so the user.config the program saves
        ' is searched for under it afterwards.
        Dim psi As New ProcessStartInfo("mono", IO.Path.Combine(Bin, "Zappy400.exe") & " " & Args) With {.UseShellExecute = False}
        psi.EnvironmentVariables("HOME") = Home
        Return Process.Start(psi)
    End Function

    <Fact>
    Public Sub CommandLineArgumentsThenExitSaveTheSettingsAndTheDataPath()
        Dim home As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath, "zappy-home-" & Guid.NewGuid.ToString("N"))).FullName
        Dim data As String = IO.Path.Combine(home, "unit129.txt")
        IO.File.WriteAllText(data, IO.File.ReadAllText(IO.Path.Combine(Bin, "MR320.txt")).Replace("unit 234", "unit 129").Replace("reg 260 234", "reg 260 129"))
        ' MR310.INF is removed first, so finding it afterwards shows this run wrote it.
        IO.File.Delete(IO.Path.Combine(Bin, "MR310.INF"))
        Using unit As New StandIn(data, "tcp")
            Dim p As Process = StartProgram(home, "127.0.0.1 129")
            ClickWindow(p.Id, 470, 160)                                   ' CONNECT
            Threading.Thread.Sleep(2000)
            ClickWindow(p.Id, 792, 40)                              ' EXIT !
            Assert.True(p.WaitForExit(10000))
        End Using
        ' Single requires exactly one user.config anywhere under the temporary home.
        Dim config As String = IO.File.ReadAllText(IO.Directory.GetFiles(home, "user.config", IO.SearchOption.AllDirectories).Single)
        Assert.Matches("DeviceAddress""[^<]*<value>129<", config)
        Assert.Matches("IPAddress""[^<]*<value>127.0.0.1<", config)
        Assert.Matches("Protocol""[^<]*<value>2<", config)
        Assert.Contains("MR310Params", IO.File.ReadAllText(IO.Path.Combine(Bin, "MR310.INF")))
        IO.Directory.Delete(home, True)
    End Sub

    <Fact>
    Public Sub RestartStartsTheProgramAgain()
        Dim home As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath, "zappy-home-" & Guid.NewGuid.ToString("N"))).FullName
        Dim p As Process = StartProgram(home, "")
        ClickWindow(p.Id, 828, 89)                                  ' Restart
        Assert.True(p.WaitForExit(10000))
        ' Scans /proc for numeric process directories whose command line contains Zappy400.exe,
        ' leaving out the process that just exited. Restart must have started another one.
        Dim others As Func(Of IEnumerable(Of Integer)) = Function() IO.Directory.GetDirectories("/proc").Select(Function(d) IO.Path.GetFileName(d)).Where(Function(n) IsNumeric(n) AndAlso CInt(n) <> p.Id AndAlso IO.File.Exists("/proc/" & n & "/cmdline") AndAlso IO.File.ReadAllText("/proc/" & n & "/cmdline").Contains("Zappy400.exe")).Select(Function(n) CInt(n))
        Assert.True(Pump(Function() others().Any))
        ' Single requires exactly one new instance.
        Dim again As Integer = others().Single
        ClickWindow(again, 792, 40)                                 ' EXIT !
        ' Waits for the instance's /proc entry to disappear after EXIT is clicked.
        Pump(Function() Not IO.Directory.Exists("/proc/" & again))
        Assert.False(IO.Directory.Exists("/proc/" & again))
        IO.Directory.Delete(home, True)
    End Sub
End Class
