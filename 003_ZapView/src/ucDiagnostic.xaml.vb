' Shows device diagnostics in four list views: status entries, four ADC voltages, four DAC values
' and four diagnostic readings, all read through the command object held in MR330. FillValues runs
' on Loaded and whenever SetMR330 assigns the object. It refreshes error counts first, then
' rebuilds all four lists, but only when the object exists and reports connected. Double-clicks
' and buttons rebuild single lists, and each status action re-reads error counts before
' PopulateStatusList redraws.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports BraviLin.clsMR330ModBusCommands
Partial Public Class ucDiagnostic
    Dim SupplyVoltages As Double() = {1.8, 5, 12, 24}
    ''' <summary>
    ''' Assigned only through SetMR330; every populate method and event handler reads it directly,
    ''' so it must be set before any of them runs.
    ''' </summary>
    Private WithEvents MR330 As BraviLin.clsMR330ModBusCommands
    Private BasePath As String

    Public Sub New()

        Me.InitializeComponent()

    End Sub

    Private Sub ucDiagnostic_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Delay blocks the calling thread for 300 ms before the first fill.
        Delay(300)
        '
        ' Load list data
        '
        FillValues()
        '
        ' show / hide update button
        '
        If My.Settings.FactoryAccess Then
            btnRecover.Visibility = Visibility.Visible
        Else
            btnRecover.Visibility = Visibility.Hidden
        End If
    End Sub
    Public WriteOnly Property SetMR330() As BraviLin.clsMR330ModBusCommands
        Set(ByVal value As BraviLin.clsMR330ModBusCommands)
            MR330 = value
            ' Filling on assignment means a control that loaded before its object was supplied
            ' still gets data once the object arrives.
            FillValues()
        End Set

    End Property


    Private Sub FillValues()
        '
        ' protect before connected
        '
        Me.BeginInit()
        ' The empty branch leaves the lists with their previous contents when there is no object
        ' or no connection.
        If MR330 Is Nothing OrElse Not MR330.IsConnected Then
        Else
            ' Error counts are read before PopulateStatusList so the status rows show current
            ' counts.
            MR330.R040_ErrorCounts()
            PopulateStatusList()
            PopulateVoltageList()
            PopulateDACList()
            PopulateDiagnosticList()
        End If
        Me.EndInit()
    End Sub


    Public WriteOnly Property SetBasePath() As String
        Set(ByVal value As String)
            BasePath = value
        End Set
    End Property

    ''' <summary>
    ''' Polls the wall clock in 1 ms sleeps until the deadline, so Delay(300) returns after at least
    ''' 300 ms.
    ''' </summary>
    Private Sub Delay(ByVal DelayInMs As Integer)
        Dim d As New DateTime
        d = Now.AddMilliseconds(DelayInMs)
        Do While Now < d
            System.Threading.Thread.Sleep(1)
        Loop
    End Sub

    ''' <summary>
    ''' Builds a single row whose four columns are ADC channels 0 to 3.
    ''' </summary>
    Private Sub PopulateVoltageList()

        lvVoltages.Items.Clear()

        Dim aListViewItem As New ListViewItem
        Dim aSubItems(3) As String
        For i As Integer = 0 To 3
            ' The format gives two decimals and a V suffix, e.g. 5.1 becomes "5.10V".
            aSubItems(i) = MR330.R300_ADCRead(i).ToString("0.00V")
        Next
        aListViewItem.Content = aSubItems
        lvVoltages.Items.Add(aListViewItem)

    End Sub


    Private Sub PopulateDACList()

        lvDac.Items.Clear()

        Dim aListViewItem As New ListViewItem
        Dim aSubItems(3) As String
        For i As Integer = 0 To 3
            aSubItems(i) = MR330.R330_DACRead(i)
        Next
        aListViewItem.Content = aSubItems
        lvDac.Items.Add(aListViewItem)

    End Sub

    Private Sub PopulateDiagnosticList()
        lvDiag.Items.Clear()

        Dim aListViewItem As New ListViewItem
        Dim aSubItems(3) As String

        aSubItems(0) = MR330.R106_Temperature
        aSubItems(1) = MR330.R339_Optical_Pulsewidth
        aSubItems(2) = MR330.R102_PositionOffset
        aSubItems(3) = MR330.R130_ScanStart

        aListViewItem.Content = aSubItems
        lvDiag.Items.Add(aListViewItem)

    End Sub

    ''' <summary>
    ''' Adds one row per status entry: active entries are red on white, entries that are not active
    ''' but have a count are AliceBlue, and the rest keep default colours.
    ''' </summary>
    Private Sub PopulateStatusList()
        lvStatus.Items.Clear()

        For Each aStatus In MR330.StatusList
            '
            ' build display
            '
            Dim aListViewItem As New ListViewItem
            Dim aSubItems(2) As String
            aSubItems(0) = aStatus.Number.ToString
            aSubItems(1) = aStatus.Description
            aSubItems(2) = aStatus.ErrorCount.ToString
            '
            ' check for active status or status count
            '
            If aStatus.IsActive Then
                aListViewItem.Background = Brushes.Red
                aListViewItem.Foreground = Brushes.White
            ElseIf aStatus.HasCount Then
                aListViewItem.Background = Brushes.AliceBlue
                aListViewItem.Foreground = Brushes.Black
            End If
            '
            ' populate
            '
            aListViewItem.Content = aSubItems
            ' Top and bottom borders draw a separator line between rows.
            aListViewItem.BorderThickness = New Thickness(0, 1, 0, 1)
            aListViewItem.BorderBrush = Brushes.LightGray
            lvStatus.Items.Add(aListViewItem)
        Next
    End Sub

    Private Sub lvStatus_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lvStatus.MouseDoubleClick
        MR330.R040_ErrorCounts()
        PopulateStatusList()
    End Sub

    Private Sub lvDac_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lvDac.MouseDoubleClick
        PopulateDACList()
    End Sub

    Private Sub btnClearActive_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnClearActive.Click
        ' Clearing happens on the device first; the counts are then re-read so the list reflects
        ' the cleared state.
        MR330.FC55_ClearStatus()
        MR330.R040_ErrorCounts()
        PopulateStatusList()
    End Sub

    Private Sub btnClearList_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnClearList.Click
        MR330.FC56_ClearErrorCount()
        MR330.R040_ErrorCounts()
        PopulateStatusList()
    End Sub

    Private Sub btnRefreshList_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnRefreshList.Click
        MR330.R040_ErrorCounts()
        PopulateStatusList()
    End Sub

    ''' <summary>
    ''' Switches to debug mode, writes 40 to scan start and 0 to DAC channel 3, then returns to
    ''' normal mode, pausing 5 ms around the writes.
    ''' </summary>
    Private Sub btnRecover_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnRecover.Click

        '
        ' Start TCA pulse to recover false status
        '
        MR330.R105_SetDdebugMode()
        System.Threading.Thread.Sleep(5)
        MR330.R130_ScanStart = 40
        MR330.R330_DACWrite(3) = 0
        System.Threading.Thread.Sleep(5)
        MR330.R105_SetNormalMode()
    End Sub

    Private Sub lvDiag_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lvDiag.MouseDoubleClick
        PopulateDiagnosticList()

    End Sub
    ''' <summary>
    ''' The path is plain concatenation, so BasePath must end with a separator; any exception while
    ''' opening the viewer is swallowed silently.
    ''' </summary>
    Private Sub lnkStatusInfo()
        Try
            Dim fAdobeReader As New frmAdobeRdr
            fAdobeReader.SetPathName = BasePath & "Documents\MR330Status.pdf"
            fAdobeReader.Show()
        Catch ex As Exception
            '
            ' catch error with configuration
            '
        End Try

    End Sub

End Class
