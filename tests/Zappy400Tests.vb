Imports BraviLin
Imports Xunit
Imports Zappy400

''' <summary>Zappy400's main form as the program starts it, against the MR320 stand-in.</summary>
Public Class Zappy400Tests

    ''' <summary>Shows the main form and connects it: over Modbus TCP/IP to 127.0.0.1, or over the unit's serial pair.</summary>
    Public Shared Function StartConnected(Optional ByVal Mode As String = "tcp", Optional ByVal Unit As StandIn = Nothing) As frmZappy400
        ' The form is shown before the radio buttons and fields are set, and connection starts
        ' only through the button click.
        Dim f As New frmZappy400
        f.Show()
        Select Case Mode
            Case "tcp"
                f.rbModbusTCP_IP.Checked = True
                f.txtIPAddress.Text = "127.0.0.1"
            Case "rtu" : f.rbSerialModbusRTU.Checked = True
            Case "iso" : f.rbSerialISO.Checked = True
        End Select
        If Mode <> "tcp" Then f.cbComPort.SelectedItem = Unit.PortName
        f.btnConnect.PerformClick()
        ' The result of Pump is not checked here, so callers assert the button text themselves.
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
            ' Toolbar button 3 must be enabled while connected and disabled again after
            ' disconnecting.
            Assert.True(f.tbrMain.Buttons(3).Enabled)
            f.btnConnect.PerformClick()
            Assert.Equal("CONNECT", f.btnConnect.Text)
            Assert.False(f.tbrMain.Buttons(3).Enabled)
            f.Dispose()
        End Using
    End Sub
End Class
