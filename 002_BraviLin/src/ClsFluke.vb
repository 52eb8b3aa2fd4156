' Drives a measuring meter over a serial port using short text commands that end in a carriage
' return. InitPort opens the port and then asks the meter for its ID, so it has to run before any
' query. Every query goes through Request, which writes the command and reads an acknowledgement
' line; when that line starts with "0", Request reads a second line of data into RcvString.
' Request also sets ok, Connected and iResult and raises MeterResult with a status text. Parse
' splits a measurement reply into a value, iUnit and olState, which GetValue and GetUnit read
' afterwards.
Imports System.Threading         ' Sleep
Imports System.IO.Ports         ' Serial Port

Imports WSMBT
Imports WSMBS

Public Class clsFluke

    Private moRs232 As New SerialPort
    Private Baudrate As Integer = 115200
    Private ComPort As Integer
    Public ok As Boolean
    Public Connected As Boolean
    Private RcvString As String
    Private iResult As String
    Private iUnit As String
    Private olState As Boolean
    Private CrLf As String = Chr(13) & Chr(10)

    Public Event MeterResult(ByVal SerialStrg As String)

    ''' <summary>
    ''' ok reflects whether the port opened. A second call on an open port only shows a message and
    ''' leaves ok and Connected unchanged.
    ''' </summary>
    Public Sub InitPort(ByVal PortName As String)
        If Not moRs232.IsOpen Then
            InitComPort(PortName)
            ok = moRs232.IsOpen
        Else
            MsgBox("Serialport: " & PortName & " is already initialized!" & CrLf & "A Serialport kan only be used once.")
            Exit Sub
        End If
        If ok Then
            ' Reading DeviceName sends "ID" and overwrites RcvString and ok. Connected becomes
            ' true only when the first five reply characters match "fluke" in any letter case.
            Select Case DeviceName.ToLower
                Case "fluke"
                    Connected = True
                Case Else
                    Connected = False
            End Select
        End If
    End Sub
    ''' <summary>
    ''' A failed open is shown to the user and clears Connected, so the caller learns of it only
    ''' through IsOpen.
    ''' </summary>
    Private Sub InitComPort(ByVal PortName As String)
        Try
            Try
                moRs232.PortName = PortName
                moRs232.BaudRate = Baudrate
                moRs232.DataBits = 8
                moRs232.Parity = IO.Ports.Parity.None
                moRs232.StopBits = StopBits.One
                ' The 200 ms limits bound each ReadLine in Request, so a silent meter makes
                ' ReadLine throw instead of blocking.
                moRs232.ReadTimeout = 200
                moRs232.WriteTimeout = 200
                ' ReadLine splits replies at CR, the same terminator Request appends to every
                ' command.
                moRs232.NewLine = Chr(13)
                moRs232.Open()
            Catch ex As Exception
                MsgBox(ex.Message & "Connection Error", MsgBoxStyle.Exclamation)
                Connected = False
            End Try
        Finally
        End Try
    End Sub
    Public ReadOnly Property SerialPortInfo() As String()
        Get
            ' An upper bound of 3 gives four entries, indices 0 to 3.
            Dim strng(3) As String
            strng(0) = "   Port#: " & moRs232.PortName
            strng(1) = "Baudrate: " & moRs232.BaudRate.ToString
            strng(2) = "Stop Bit: " & moRs232.StopBits.ToString
            strng(3) = " Timeout: " & moRs232.ReadTimeout.ToString
            SerialPortInfo = strng
        End Get
    End Property

    ''' <summary>
    ''' ok starts true and is cleared by any timeout or rejected command, so callers check it after
    ''' each request. After any failure RcvString holds "T". A first character other than "0" counts
    ''' as a rejected command.
    ''' </summary>
    Private Sub Request(ByVal CmdStrg As String)
        ok = True
        If moRs232 Is Nothing Then Exit Sub
        If moRs232.IsOpen = False Then Exit Sub

        ' Dropping stale input keeps a late reply to an earlier command from being read as the
        ' answer to this one.
        moRs232.DiscardInBuffer()   'Is zeker niet mis.

        moRs232.Write(CmdStrg & vbCr)

        Try
            RcvString = moRs232.ReadLine
            Connected = True
        Catch ex As Exception
            ok = False
            RcvString = "T"
            iResult = "Fluke Timeout..!"
            Debug.WriteLine(iResult)
            Connected = False
            RaiseEvent MeterResult(iResult)
            Exit Sub
        End Try
        If RcvString Is Nothing Then
            RcvString = "T"
            ok = False
            iResult = "Time Out..!"
            Debug.WriteLine(iResult)
            RaiseEvent MeterResult(iResult)
        Else
            If RcvString(0) <> "0" Then
                ok = False
                iResult = "Bad Command..!"
                Debug.WriteLine(iResult)
                RaiseEvent MeterResult(iResult)
            Else
                If RcvString(0) = "0" Then
                    Try
                        'Eerste cr afvangen
                        RcvString = moRs232.ReadLine
                        'tweede cr afvangen
                        Connected = True
                    Catch ex As Exception
                        iResult = "Fluke Timeout..!"
                        Debug.WriteLine(iResult)
                        RcvString = "T"
                        ok = False
                        Debug.WriteLine("Time Out..!")
                        RaiseEvent MeterResult(iResult)
                        Exit Sub
                    End Try
                End If
                ' Reached only when both lines were read. iResult is not set here, so Result keeps
                ' its previous text.
                RaiseEvent MeterResult("Ok!")
            End If
        End If
    End Sub
    Public ReadOnly Property Result() As String
        Get
            Result = iResult
        End Get
    End Property
    ''' <summary>
    ''' Returns the number before the first comma, or 0 for Nothing or unparseable text. For
    ''' example, "-2.5,VDC,OL" gives -2.5, sets iUnit to "VDC" and sets olState to true, followed by
    ''' a 100 ms pause. A third field starting with anything other than "OL" or "BL" sets olState to
    ''' false.
    ''' </summary>
    Private Function Parse(ByVal Reading As String) As Double
        Dim ParseString(3) As String
        If Reading Is Nothing Then
            Parse = 0
        Else
            ParseString = Reading.Split(","c)
            Parse = 0
            Try
                ' The meter writes "." as its decimal point whatever the locale; non-numbers throw
                ' and the result then stays 0.
                Parse = Double.Parse(ParseString(0), Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
            End Try
            ' A short reply (the "T" of a timeout) has no unit or state.
            If ParseString.Length < 3 Then Exit Function
            Dim OlCheck As String = ParseString(2).Substring(0, 2)
            iUnit = ParseString(1)
            If OlCheck = "OL" Or OlCheck = "BL" Then
                olState = True
                System.Threading.Thread.Sleep(100)
            Else
                olState = False
            End If
        End If
    End Function
    Public ReadOnly Property Identification() As String
        Get
            Request("ID")
            Identification = RcvString
        End Get
    End Property
    Public ReadOnly Property GetQM() As String
        Get
            Request("QM")
            GetQM = RcvString
        End Get
    End Property
    Public ReadOnly Property GetQDDA() As String
        Get
            Request("QDDA")
            GetQDDA = RcvString
        End Get
    End Property


    ''' <summary>
    ''' Returns "none" unless the ID reply is longer than five characters; in that case it returns
    ''' the first five characters.
    ''' </summary>
    Public ReadOnly Property DeviceName() As String
        Get
            DeviceName = "none"
            Request("ID")
            If RcvString IsNot Nothing Then
                If RcvString.Length > 5 Then
                    DeviceName = RcvString.Substring(0, 5)
                End If
            End If
        End Get
    End Property
    Public ReadOnly Property GetValue() As Double
        Get
            Request("QM")
            Dim result As Double
            ' The value of this first reading is discarded. The call still refreshes iUnit and
            ' olState before the loop.
            Parse(RcvString)
            System.Threading.Thread.Sleep(200)
            ' Forcing overload true makes the loop query at least once. It keeps polling QM until
            ' a non-overload reading arrives, for up to 20 queries or until the meter stops
            ' answering, and returns the last reading rather than the first one.
            olState = True
            Dim Queries As Integer = 0
            While olState And Queries < 20
                Request("QM")
                result = Parse(RcvString)
                Queries += 1
                If Not ok Then Exit While
            End While
            GetValue = result
        End Get
    End Property

    Public ReadOnly Property GetUnit() As String
        Get
            GetUnit = iUnit
        End Get
    End Property

    ''' <summary>
    ''' After Close the port can be opened again through InitPort, since InitPort checks only
    ''' IsOpen.
    ''' </summary>
    Public Sub Close()
        moRs232.Close()
    End Sub
End Class
