' Shows the Modbus settings of an MR330 device and lets the user change its baud rate. The host
' supplies the command object through SetMR330 and the document folder through SetBasePath. On
' load, the control fills the baud list, reads every command and selects the entry that matches
' register 139. Changing the selection writes the chosen list index back to that register.
Imports BraviLin
Partial Public Class UcModBus

    Private WithEvents MR330 As clsMR330ModBusCommands
    Public Event ShowTerminators(Visible As Boolean)
    Dim Basepath As String
    Dim ModComByte As Int32
    Dim Baudrates() As Int32 = New Int32() {9600, 19200, 38400, 57600, 115200}

    Private Sub UcModBus_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        ' Clearing the items raises SelectionChanged with index -1, which the handler ignores.
        cbBaud.Items.Clear()
        cbBaud.Items.Add(9600)
        cbBaud.Items.Add(19200)
        cbBaud.Items.Add(38400)
        cbBaud.Items.Add(57600)
        cbBaud.Items.Add(115200)

        ' When no device object was set or the device is offline, nothing is read and no baud
        ' entry is selected.
        If (MR330 IsNot Nothing) AndAlso MR330.IsConnected Then
            MR330.ReadAll(MR330.ListCommands)
            ModComByte = MR330.R139_ComBaudRate
            AssignComboBox(cbBaud, MR330.ComBaudrateFromByte(ModComByte))
        End If
    End Sub

    Public WriteOnly Property SetMR330 As clsMR330ModBusCommands
        Set(value As clsMR330ModBusCommands)
            MR330 = value
            ' value must not be Nothing, because IsConnected is read at once.
            If (MR330.IsConnected = True) Then
                Me.lvCmd.DataContext = MR330.ListCommands
            End If
        End Set
    End Property

    Public WriteOnly Property SetBasePath As String
        Set(value As String)
            Basepath = value
        End Set
    End Property

    Private Sub AssignComboBox(cb As System.Windows.Controls.ComboBox, Index As Int32)
        ' An index past the end of the list, such as 7 with five rates, falls back to the first
        ' entry, 9600.
        If cb.Items.Count > Index Then
            cb.SelectedIndex = Index
        Else
            cb.SelectedIndex = 0
        End If
    End Sub

    Private Sub btRefreshList_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btRefreshList.Click
        MR330.ReadAll(MR330.ListCommands)
    End Sub

    Private Sub lnkResetBtn()
        RaiseEvent ShowTerminators(True)
    End Sub
    Private Sub lnkModBusInstructions()
        Try
            Dim frmAdobe As New frmAdobeRdr
            ' Basepath is joined directly to the file name, so it needs a trailing path separator;
            ' any failure to open the viewer is silently ignored.
            frmAdobe.SetPathName = Basepath & "Documents\MR330Modbus.pdf"
            frmAdobe.Show()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lnkJ3()
        Try
            Dim frmAdobe As New frmAdobeRdr
            frmAdobe.SetPathName = Basepath & "Documents\Connector-J3.pdf"
            frmAdobe.Show()
        Catch ex As Exception

        End Try
    End Sub


    Private Sub cbBaud_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbBaud.SelectionChanged

        If cbBaud.SelectedIndex < 0 Then Exit Sub
        ' Comparing against the stored value stops a re-selection of the same entry from writing
        ' register 139 again.
        If (cbBaud.SelectedIndex <> ModComByte) Then
            MR330.R139_ComBaudRate = cbBaud.SelectedIndex
            ModComByte = cbBaud.SelectedIndex
            Me.btRefreshList.Focus()
        End If
    End Sub

End Class
