Imports BraviLin
Imports Xunit
Imports Zappy400

''' <summary>Zappy400's main form as the program starts it, against the MR320 stand-in.</summary>
Public Class Zappy400Tests

    ''' <summary>Pumps the form's messages until Done holds or 10 s have passed.</summary>
    Public Shared Function Pump(ByVal Done As Func(Of Boolean)) As Boolean
        Dim deadline As DateTime = Now.AddSeconds(10)
        While Not Done() AndAlso Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return Done()
    End Function

    ''' <summary>Shows the main form and connects it over Modbus TCP/IP to 127.0.0.1.</summary>
    Public Shared Function StartConnected() As frmZappy400
        Dim f As New frmZappy400
        f.Show()
        f.rbModbusTCP_IP.Checked = True
        f.txtIPAddress.Text = "127.0.0.1"
        f.btnConnect.PerformClick()
        Pump(Function() f.btnConnect.Text = "Disconnect !")
        Return f
    End Function

    <Fact>
    Public Sub ConnectAndDisconnectOverTcp()
        Using unit As New StandIn("MR320.txt", "tcp")
            Dim f As frmZappy400 = StartConnected()
            Assert.Equal("Disconnect !", f.btnConnect.Text)
            Assert.Equal(Color.Red, f.btnConnect.BackColor)
            Assert.StartsWith("ModbusTCP/IP Protocol using IP Address: 127.0.0.1", f.Text)
            Assert.True(f.tbrMain.Buttons(3).Enabled)
            f.btnConnect.PerformClick()
            Assert.Equal("CONNECT", f.btnConnect.Text)
            Assert.False(f.tbrMain.Buttons(3).Enabled)
            f.Dispose()
        End Using
    End Sub
End Class
