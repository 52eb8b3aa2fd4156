' Test helper: runs the device stand-in (stubs/DeviceStandIn) for a test, over TCP on 127.0.0.1 or
' over a socat pty pair whose app end is a /dev/ttyUSBn link.
Imports System.Diagnostics

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Public Class StandIn
    Implements IDisposable
    Private ReadOnly Procs As New List(Of Process)
    Public Shared NextTty As Integer = 70
    Public PortName As String
    ''' <summary>What the stand-in printed after its start: each write it took ("reg 272 = 720", "coil 2 = True").</summary>
    Public ReadOnly Output As New Concurrent.ConcurrentQueue(Of String)

    Private Function Start(ByVal File As String, ByVal Args As String) As Process
        Dim p As Process = Process.Start(New ProcessStartInfo(File, Args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Procs.Add(p)
        Return p
    End Function

    Private Sub StartStandIn(ByVal Args As String)
        Dim p As Process = Start("mono", Args)
        If p.StandardOutput.ReadLine() Is Nothing Then Throw New InvalidOperationException("the device stand-in did not start: " & Args)
        Dim reader As New Threading.Thread(Sub()
                                               Dim line As String = p.StandardOutput.ReadLine()
                                               While line IsNot Nothing
                                                   Output.Enqueue(line)
                                                   line = p.StandardOutput.ReadLine()
                                               End While
                                           End Sub)
        reader.IsBackground = True
        reader.Start()
    End Sub

    ''' <summary>Plays the unit of DataFile; Mode is tcp (port 1312, the MR320's), rtu, iso or fluke.</summary>
    Public Sub New(ByVal DataFile As String, ByVal Mode As String)
        Dim exe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DeviceStandIn.exe")
        Dim data As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DataFile)
        If Mode = "tcp" Then
            StartStandIn(String.Join(" ", exe, data, "tcp", 1312))
        Else
            Dim n As Integer = Threading.Interlocked.Increment(NextTty)
            PortName = "/dev/ttyUSB" & n
            Dim dev As String = "/tmp/devport" & n
            Start("socat", "pty,raw,echo=0,link=" & PortName & " pty,raw,echo=0,link=" & dev)
            For i As Integer = 1 To 50
                If IO.File.Exists(PortName) AndAlso IO.File.Exists(dev) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            StartStandIn(String.Join(" ", exe, data, Mode, dev))
        End If
    End Sub

    ''' <summary>Waits up to 3 s for the stand-in to print Line.</summary>
    Public Function Saw(ByVal Line As String) As Boolean
        Dim deadline As DateTime = Now.AddSeconds(3)
        While Not Output.Contains(Line) AndAlso Now < deadline
            Threading.Thread.Sleep(20)
        End While
        Return Output.Contains(Line)
    End Function

    ''' <summary>Ends the unit but keeps its serial pair open: requests then time out.</summary>
    Public Sub Silence()
        Procs.Last.Kill()
        Procs.Last.WaitForExit()
    End Sub

    ''' <summary>Ends the unit (and its serial pair): it stops answering.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In Enumerable.Reverse(Procs)
            If Not p.HasExited Then p.Kill()
            p.WaitForExit()
        Next
    End Sub
End Class
