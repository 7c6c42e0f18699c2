' Drives a serial-connected board by sending fixed six-byte command frames and turning framed
' replies into events. StartCommunication must be called first: it opens the port with the current
' ComPort and BaudRate, sends two keepalive frames and starts a 10 ms polling timer and a 5 s
' watchdog timer. The control methods check the port number against DigitalCount, AnalogCount,
' PWMPorts or ServoPorts, build a frame and pass it to SendCommand; rejected input is reported
' through LogMessageReceived instead of throwing. Incoming bytes are gathered in CBuffer by
' ProcessSerialData, reached from either the DataReceived handler or the polling timer, and each
' complete frame goes to ProcessCommand, which raises the data, watchdog or log events.
Imports System.IO.Ports
Imports System.Threading


Public Class Arduino
    Inherits Object


#Region "Enums"
    ''' <summary>
    ''' Declared WithEvents, so assigning a new port object here is enough for the field to hold the
    ''' live port; the DataReceived handler is still attached by hand in StartCommunication.
    ''' </summary>
    Private WithEvents serialPort1 As System.IO.Ports.SerialPort


    ''' <summary>
    ''' Holds 31 bytes (indices 0 to 30) of received data not yet parsed; a frame longer than this
    ''' can never be completed.
    ''' </summary>
    Dim CBuffer(30) As Byte 'serial port receive buffer
    ''' <summary>
    ''' Number of valid bytes at the front of CBuffer, which is also the index where the next read
    ''' is stored.
    ''' </summary>
    Dim BufferPointer As Integer

    ''' <summary>
    ''' The numeric value of the chosen member (Input 0, DigitalOutput 1, PWMOutput 2) is what
    ''' SetDigitalDirection sends as the data byte.
    ''' </summary>
    Public Enum DigitalDirection
        Input
        DigitalOutput
        PWMOutput
    End Enum

#End Region

#Region "Properties"

    ''' <summary>
    ''' Read only by StartCommunication, so a change takes effect the next time the port is opened.
    ''' </summary>
    Private _ComPort As String = "COM8"
    Public Property ComPort() As String
        Get
            Return _ComPort
        End Get
        Set(ByVal value As String)
            _ComPort = value
        End Set
    End Property
    Private _BaudRate As Integer = 9600
    ''' <summary>
    ''' Exposed as String but stored as Integer; the setter converts the text to a number for the
    ''' comparison, keeps only 9600 or 19200, and any other number falls back to 9600, so setting
    ''' 115200 leaves 9600.
    ''' </summary>
    Public Property BaudRate() As String
        Get
            Return _BaudRate
        End Get
        Set(ByVal value As String)
            If value = 9600 Or value = 19200 Then
                _BaudRate = value
            Else
                _BaudRate = 9600
            End If
        End Set
    End Property


    ''' <summary>
    ''' Upper bound for every digital port check: a port passes when it is less than this value, so
    ''' with 14 the ports 0 to 13 are accepted.
    ''' </summary>
    Private _DigitalCount As Integer = 14
    Public Property DigitalCount() As Integer
        Get
            Return _DigitalCount
        End Get
        Set(ByVal value As Integer)
            _DigitalCount = value
        End Set

    End Property
    ''' <summary>
    ''' Upper bound for the analog port checks, used the same way as DigitalCount.
    ''' </summary>
    Private _AnalogCount As Integer = 6
    Public Property AnalogCount() As Integer
        Get
            Return _AnalogCount
        End Get
        Set(ByVal value As Integer)
            _AnalogCount = value
        End Set

    End Property
    Private _ServoCount As Integer = 2

    ''' <summary>
    ''' The getter hands out this same array, so a caller that changes its elements changes which
    ''' ports SetDigitalDirection and SetDigitalValue treat as PWM.
    ''' </summary>
    Private _PWMPorts() As Integer = {3, 5, 6, 9, 10, 11}
    Public Property PWMPorts() As Integer()
        Get
            Return _PWMPorts
        End Get
        Set(ByVal value() As Integer)
            _PWMPorts = value
        End Set
    End Property

    ''' <summary>
    ''' Membership in this array is the only port check for the servo methods; DigitalCount is not
    ''' consulted.
    ''' </summary>
    Private _ServoPorts() As Integer = {9, 10}
    Public Property ServoPorts() As Integer()
        Get
            Return _ServoPorts
        End Get
        Set(ByVal value() As Integer)
            _ServoPorts = value
        End Set
    End Property

#End Region

#Region "Members"
    
    Public Sub New()
    End Sub

    Public Sub New(ByVal PortName As String)
        _ComPort = PortName.Trim()
    End Sub

    ''' <summary>
    ''' The baud text is converted and stored directly, without the 9600/19200 filter that the
    ''' BaudRate setter applies.
    ''' </summary>
    Public Sub New(ByVal PortName As String, ByVal BaudRate As String)
        _ComPort = PortName.Trim()
        _BaudRate = CType(BaudRate.Trim, Integer)
    End Sub
    Private CommandBuffer As String
    ''' <summary>
    ''' Gate flag set to 1 through Interlocked.CompareExchange while ProcessSerialData runs, so the
    ''' serial event and the polling timer never parse CBuffer at the same time.
    ''' </summary>
    Private Receiving As Integer
    'WatchDog controller
    Private WithEvents WatchDogTimer As System.Timers.Timer
    ''' <summary>
    ''' Declared WithEvents, so the Handles clause on CheckTimerElapsed is attached as soon as
    ''' StartCommunication assigns the timer.
    ''' </summary>
    Private WithEvents CheckTimer As System.Timers.Timer
    'Events
    Public Event DigitalDataReceived(ByVal DPortNr As Integer, ByVal Value As Integer)
    Public Event AnalogDataReceived(ByVal APortNr As Integer, ByVal Value As Integer)
    Public Event LogMessageReceived(ByVal Message As String)
    Public Event WatchdogReceived()
    ''' <summary>
    ''' Raised from the watchdog timer when no H frame arrived within 5 seconds; like the other
    ''' events it is raised on a worker thread, so UI handlers must marshal back themselves.
    ''' </summary>
    Public Event ConnectionLost()


    ''' <summary>
    ''' Returns True only when the port opened and the timers started; an exception from Open, such
    ''' as a missing or busy port, is caught, logged and gives False.
    ''' </summary>
    Public Function StartCommunication() As Boolean
        Dim Result As Boolean = False
        Dim Watchdog(5) As Byte
        Try

            ' A port opened by an earlier call is closed first, so that it can be opened again.
            If Not IsNothing(serialPort1) Then
                serialPort1.Dispose()
            End If
            Dim components As New System.ComponentModel.Container '' required by windows/framework
            serialPort1 = New System.IO.Ports.SerialPort(components) '' required by windows/framework

            ' create serialPort
            serialPort1.PortName = _ComPort
            serialPort1.BaudRate = _BaudRate
            '' make the COM port object and open the serial port.
            '' open serialPort
            serialPort1.Open()

            If Not serialPort1.IsOpen() Then
                WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Unable to open comport...")
                Result = False
                Exit Function
            End If

            ' wait for serialPort
            serialPort1.DtrEnable = True

            WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Serial port is open")
            ' Pauses the caller for one second after raising DTR before the first frame is
            ' written.
            Thread.Sleep(1000)

            ' set up keepalive watchdog
            Watchdog(0) = 40
            Watchdog(1) = 0 'command code 0
            Watchdog(2) = 0 'data is not used in watchdog command
            Watchdog(3) = 0 'data is not used in watchdog command
            Watchdog(4) = 41
            Watchdog(5) = 0

            'Give serial port 2 seconds, otherwise the first command is not sent
            SendCommand(Watchdog)
            ' The keepalive is written twice; SendCommand writes all but the final byte, so each
            ' write puts the five bytes 40 0 0 0 41 on the line.
            SendCommand(Watchdog)
           
            ' If no H frame resets this 5000 ms timer first, WatchdogTimerElaped raises
            ' ConnectionLost.
            WatchDogTimer = New Timers.Timer(5000D)
            WatchDogTimer.Enabled = True
            WatchDogTimer.Start()
            ' Polls every 10 ms so bytes still get parsed when a DataReceived call was skipped
            ' because the other path held the Receiving gate.
            CheckTimer = New Timers.Timer(10D)
            CheckTimer.Start()

            Result = True

            ' Add the event handler
            AddHandler serialPort1.DataReceived, New SerialDataReceivedEventHandler(AddressOf OnReceived)

        Catch ex As System.Exception
            WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Error opening comport...")
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Runs on the serial port's event thread; if the polling timer is already parsing, this call
    ''' returns at once and leaves the bytes for the next pass.
    ''' </summary>
    Private Sub OnReceived(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)
        If Interlocked.CompareExchange(Receiving, 1, 0) = 0 Then
            ProcessSerialData()
            Receiving = 0
        End If
    End Sub

    ''' <summary>
    ''' Same gate as OnReceived; whichever path wins the CompareExchange parses everything waiting,
    ''' and the loser does nothing.
    ''' </summary>
    Private Sub CheckTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles CheckTimer.Elapsed
        If Interlocked.CompareExchange(Receiving, 1, 0) = 0 Then
            ProcessSerialData()
            Receiving = 0
        End If
    End Sub

#End Region

#Region "Controll"
    ''' <summary>
    ''' Sends code 82 with the port and the direction's enum number, for example PWMOutput on port 9
    ''' gives 40 82 9 2 41. PWMOutput is sent only for ports listed in PWMPorts; Input and
    ''' DigitalOutput are sent for any port below DigitalCount.
    ''' </summary>
    Public Sub SetDigitalDirection(ByVal Port As Integer, ByVal Direction As DigitalDirection)
        If Port < _DigitalCount Then

            If Direction = DigitalDirection.PWMOutput Then
                If Array.IndexOf(_PWMPorts, Port) >= 0 Then
                    Dim AO(5) As Byte
                    AO(0) = 40
                    AO(1) = 82
                    ' With default overflow checking, a port or value outside 0 to 255 throws
                    ' OverflowException on this assignment, before anything is sent, and the
                    ' exception reaches the caller.
                    AO(2) = Port
                    AO(3) = Direction
                    AO(4) = 41
                    AO(5) = 0
                    SendCommand(AO)
                Else
                    WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Unable to set port " & Port.ToString & " to PWM")
                End If
            Else
                Dim AO(5) As Byte
                AO(0) = 40
                AO(1) = 82
                AO(2) = Port
                AO(3) = Direction
                AO(4) = 41
                AO(5) = 0
                SendCommand(AO)
            End If
        Else
            WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & Port.ToString & " is not allowed")
        End If
    End Sub
    ''' <summary>
    ''' The allowed value depends on the port: a PWM port takes 0 to 255 (port 9 with 128 sends 40
    ''' 80 9 128 41), any other port takes only 0 or 1, so port 4 with 2 is logged and not sent.
    ''' </summary>
    Public Sub SetDigitalValue(ByVal Port As Integer, ByVal Value As Integer)
        If Port < _DigitalCount Then
            If Array.IndexOf(_PWMPorts, Port) >= 0 Then
                ' value for pwmport
                If Value < 256 Then
                    Dim AO(5) As Byte
                    AO(0) = 40
                    AO(1) = 80
                    AO(2) = Port
                    AO(3) = Value
                    AO(4) = 41
                    AO(5) = 0
                    SendCommand(AO)
                Else
                    WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & Port.ToString & " value " & Value.ToString & " not allowed")
                End If
            Else
                ' value for digitaloutport
                If Value < 2 Then
                    Dim AO(5) As Byte
                    AO(0) = 40
                    AO(1) = 80
                    AO(2) = Port
                    AO(3) = Value
                    AO(4) = 41
                    AO(5) = 0
                    SendCommand(AO)
                Else
                    WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & Port.ToString & " value " & Value.ToString & " not allowed")
                End If
            End If
        Else
            WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & Port.ToString & " is not allowed")
        End If
    End Sub

    ''' <summary>
    ''' Sends code 68 with data byte 1 to enable or 0 to disable; EnableAnalogPort, EnableServoPort
    ''' and EnableDigitalTrigger build the same frame with their own codes.
    ''' </summary>
    Public Sub EnableDigitalPort(ByVal Port As Integer, ByVal Enable As Boolean)
        If Port < _DigitalCount Then

            If Enable = True Then
                Dim AO(5) As Byte
                AO(0) = 40
                AO(1) = 68
                AO(2) = Port
                AO(3) = 1
                AO(4) = 41
                AO(5) = 0
                SendCommand(AO)
            Else
                Dim AO(5) As Byte
                AO(0) = 40
                AO(1) = 68
                AO(2) = Port
                AO(3) = 0
                AO(4) = 41
                AO(5) = 0
                SendCommand(AO)
            End If
        Else
            WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & Port.ToString & " is not allowed")
        End If
    End Sub
    Public Sub EnableAnalogPort(ByVal Port As Integer, ByVal Enable As Boolean)
        If Port < _AnalogCount Then
            If Enable = True Then
                Dim AO(5) As Byte
                AO(0) = 40
                AO(1) = 65
                AO(2) = Port
                AO(3) = 1
                AO(4) = 41
                AO(5) = 0
                SendCommand(AO)
            Else
                Dim AO(5) As Byte
                AO(0) = 40
                AO(1) = 65
                AO(2) = Port
                AO(3) = 0
                AO(4) = 41
                AO(5) = 0
                SendCommand(AO)
            End If
        Else
            WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & Port.ToString & " is not allowed")
        End If
    End Sub
    Public Sub EnableServoPort(ByVal Port As Integer, ByVal Enable As Boolean)
        If Array.IndexOf(_ServoPorts, Port) >= 0 Then

            If Enable = True Then
                Dim AO(5) As Byte
                AO(0) = 40
                AO(1) = 81
                AO(2) = Port
                AO(3) = 1
                AO(4) = 41
                AO(5) = 0
                SendCommand(AO)
            Else
                Dim AO(5) As Byte
                AO(0) = 40
                AO(1) = 81
                AO(2) = Port
                AO(3) = 0
                AO(4) = 41
                AO(5) = 0
                SendCommand(AO)
            End If
        Else
            WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & Port.ToString & " is not allowed")
        End If
    End Sub

    ''' <summary>
    ''' Accepts 0 to 179 only, so 180 is logged as not allowed; both rejections log the same
    ''' message, including when the port is missing from ServoPorts.
    ''' </summary>
    Public Sub SetServoValue(ByVal Port As Integer, ByVal Value As Integer)
        If Array.IndexOf(_ServoPorts, Port) >= 0 Then
            If Value >= 0 And Value < 180 Then
                Dim AO(5) As Byte
                AO(0) = 40
                AO(1) = 79
                AO(2) = Port
                AO(3) = Value
                AO(4) = 41
                AO(5) = 0
                SendCommand(AO)
            Else
                WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & Port.ToString & " value " & Value.ToString & " not allowed")
            End If
        Else
            WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & Port.ToString & " value " & Value.ToString & " not allowed")
        End If
    End Sub

    Public Sub EnableDigitalTrigger(ByVal Port As Integer, ByVal Enable As Boolean)
        If Port < _DigitalCount Then
            If Enable = True Then
                Dim AO(5) As Byte
                AO(0) = 40
                AO(1) = 84
                AO(2) = Port
                AO(3) = 1
                AO(4) = 41
                AO(5) = 0
                SendCommand(AO)
            Else
                Dim AO(5) As Byte
                AO(0) = 40
                AO(1) = 84
                AO(2) = Port
                AO(3) = 0
                AO(4) = 41
                AO(5) = 0
                SendCommand(AO)
            End If
        Else
            WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & Port.ToString & " is not allowed")
        End If
    End Sub
    ''' <summary>
    ''' Sends code 83 with the threshold as the data byte, so thresholds are limited to values below
    ''' 256.
    ''' </summary>
    Public Sub EnableAnalogTrigger(ByVal Port As Integer, ByVal Threshold As Integer)
        If Port < _AnalogCount Then
            If Threshold < 256 Then
                Dim AO(5) As Byte
                AO(0) = 40
                AO(1) = 83
                AO(2) = Port
                AO(3) = Threshold
                AO(4) = 41
                AO(5) = 0
                SendCommand(AO)
            Else
                WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & Port.ToString & " value " & Threshold.ToString & " not allowed")
            End If
        Else
            WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & Port.ToString & " is not allowed")
        End If
    End Sub

    ''' <summary>
    ''' Returns nothing itself; a reading reaches the caller only if the board answers with a D
    ''' frame, which ProcessCommand turns into DigitalDataReceived.
    ''' </summary>
    Public Sub GetDigitalValue(ByVal Port As Integer)
        If Port < _DigitalCount Then

            Dim AO(5) As Byte
            AO(0) = 40
            AO(1) = 86
            AO(2) = Port
            AO(3) = 0
            AO(4) = 41
            AO(5) = 0
            SendCommand(AO)

        Else
            WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & Port.ToString & " is not allowed")
        End If
    End Sub

    ''' <summary>
    ''' Like GetDigitalValue, the result arrives only through AnalogDataReceived when an A frame
    ''' comes back.
    ''' </summary>
    Public Sub GetAnalogValue(ByVal Port As Integer)
        If Port < _AnalogCount Then

            Dim AO(5) As Byte
            AO(0) = 40
            AO(1) = 87
            AO(2) = Port
            AO(3) = 0
            AO(4) = 41
            AO(5) = 0
            SendCommand(AO)

        Else
            WriteDebug(System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & Port.ToString & " is not allowed")
        End If
    End Sub
#End Region

#Region "CommandBuilder"

    ''' <summary>
    ''' Writes Command.Length - 1 bytes, so the trailing 0 of every six-byte frame stays local;
    ''' nothing is written while the port is closed, and write errors are swallowed without a log
    ''' entry.
    ''' </summary>
    Private Sub SendCommand(ByVal Command() As Byte)
        Try
            If Command.Length > 0 Then
                If serialPort1.IsOpen Then
                    serialPort1.Write(Command, 0, Command.Length - 1)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads as many bytes as fit into CBuffer and then cuts out every complete frame. For example,
    ''' buffer 7 40 68 3 1 41 (6 bytes): the start byte is at 1, so one byte is shifted off; the end
    ''' byte is then at 4, bytes 0 to 4 go to ProcessCommand, which raises DigitalDataReceived(3,
    ''' 1), and shifting 5 leaves BufferPointer at 0.
    ''' </summary>
    Private Sub ProcessSerialData()
        'reads all the data and processes it byte by byte
        Dim ReadBytes As Integer
        Try

            'Read as long soon is there are bytes waiting and DataThreshold is met
            While serialPort1.BytesToRead > 0
                'Add every byte to the databuffer
                ReadBytes = serialPort1.Read(CBuffer, BufferPointer, Math.Min(serialPort1.BytesToRead(), CBuffer.Length - BufferPointer))
                ' Once the buffer is full the read count becomes 0, so the inner loop must free
                ' space or the outer loop would spin on the same bytes.
                BufferPointer = BufferPointer + ReadBytes

                'As long as there is data, parse it
                While BufferPointer > 0
                    'Try to find start of command sequence
                    Dim CommandStart As Integer = -1
                    For Index As Int16 = 0 To BufferPointer - 1
                        If CBuffer(Index) = 40 Then
                            'CommandFound
                            CommandStart = Index
                            Exit For
                        End If
                    Next Index

                    'No start is found, clear buffer
                    If CommandStart = -1 Then
                        ' Nothing before a start byte can ever form a frame, so the whole buffer
                        ' is discarded and BufferPointer becomes 0.
                        ClearCBuffer()
                    End If

                    If CommandStart > 0 Then
                        LeftShiftCBuffer(CommandStart)
                    End If

                    ' Zero doubles as not found, because after the shift index 0 always holds the
                    ' start byte and can never be the end byte.
                    Dim CommandEnd As Integer = 0
                    For Index As Int16 = 0 To BufferPointer - 1
                        If CBuffer(Index) = 41 Then
                            'Command End found
                            CommandEnd = Index
                            Exit For
                        End If
                    Next Index

                    'Command end is found
                    If CommandEnd > 0 Then
                        ' Sized CommandEnd, so the copy includes both the start and end bytes that
                        ' ProcessCommand checks.
                        Dim Command(CommandEnd) As Byte

                        'Read bytes out of BUFFER
                        For Index As Integer = 0 To CommandEnd
                            Command(Index) = CBuffer(Index)
                        Next Index

                        'Process command
                        ProcessCommand(Command)

                        'Shiftleft buffer 
                        LeftShiftCBuffer(CommandEnd + 1)
                    ElseIf BufferPointer = CBuffer.Length Then
                        ' A full buffer without an end byte holds no frame: drop its start byte.
                        LeftShiftCBuffer(1)
                    Else

                        'Not full command received, exit parse loop and wait for new bytes
                        Exit While
                    End If
                End While
            End While
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Zeroes every byte as well as the count, so stale data never looks like a start or end byte.
    ''' </summary>
    Private Sub ClearCBuffer()
        For Index As Integer = 0 To CBuffer.Length - 1
            CBuffer(Index) = 0
        Next Index
        BufferPointer = 0
    End Sub

    ''' <summary>
    ''' Moves bytes NrOfPlaces to the end down to index 0 and zero-fills the freed tail; for
    ''' example, shifting 2 with BufferPointer 6 leaves 4 valid bytes starting at the old index 2.
    ''' </summary>
    Private Sub LeftShiftCBuffer(ByVal NrOfPlaces As Integer)

        For Index As Integer = NrOfPlaces To CBuffer.Length - 1
            CBuffer(Index - NrOfPlaces) = CBuffer(Index)
        Next Index

        For Index As Integer = CBuffer.Length - NrOfPlaces To CBuffer.Length - 1
            CBuffer(Index) = 0

        Next Index

        BufferPointer = BufferPointer - NrOfPlaces

    End Sub

    Private Sub ProcessCommand(ByVal CommandBytes() As Byte)
        'When a command is received it is returned in a form:"(xyyyy)" Where ( is start of command
        'x is the command code
        'yyyy is the data
        'The primary command code is "(Q....)characters" there are two different types of "Q" command
        'The first one is a command that has 5 numbers ex:(Qxxxxx) and describes the command from arduino
        'The other is a command with tekst after the Q and can vary on lenght
        Try
            ' Frames from ProcessSerialData always start with 40 and end with 41; this check
            ' matters only for other callers.
            If CommandBytes(0) = 40 And CommandBytes(CommandBytes.Length - 1) = 41 Then
                'The command is valid
                'Select case by command code that is after the startsequence

                Dim CommandCode As Char = ChrW(CommandBytes(1))
                Dim bPort As Integer
                Dim Data As Integer
                Dim CommandTekst As String
                Dim strbyte As String
                Dim ind As Integer

                Dim textIndex As Integer
                Select Case CommandCode
                    ' A D frame needs at least 4 bytes; a shorter one makes the index fail, which
                    ' the Catch reports as a bad command format.
                    Case "D"c
                        'Digital port received
                        bPort = CommandBytes(2)
                        Data = CommandBytes(3)
                        'Fire the event
                        RaiseEvent DigitalDataReceived(bPort, Data)
                    Case "A"c
                        'Analog port received
                        bPort = CommandBytes(2)
                        ' Combines the two data bytes as high * 256 + low. For example, bytes 2
                        ' and 10 give 2 * 256 + 10 = 522.
                        Data = CommandBytes(3) * 256 + CommandBytes(4)
                        'Fire the events
                        RaiseEvent AnalogDataReceived(bPort, Data)
                    ' Any H frame counts as proof of life: the running watchdog is disposed and a
                    ' fresh 5000 ms one started, so ConnectionLost fires only after 5 seconds
                    ' without one.
                    Case "H"c
                        'WatchDog triggerd
                        bPort = 0
                        Data = 0
                        'Fire the event
                        RaiseEvent WatchdogReceived()
                        'Stop en dispose timer
                        If Not IsNothing(WatchDogTimer) Then
                            WatchDogTimer.Stop()
                            WatchDogTimer.Dispose()
                        End If
                        'Create new timer if nesscerly
                        WatchDogTimer = New Timers.Timer(5000D)
                        WatchDogTimer.Enabled = True
                        WatchDogTimer.Start()
                    ' Q frames are logged as decimal byte values separated by spaces, including
                    ' the start and end bytes; no event other than the log is raised.
                    Case "Q"c

                        CommandTekst = String.Empty
                        For textIndex = 0 To CommandBytes.Length - 1
                            CommandTekst = CommandTekst & CommandBytes(textIndex).ToString & " "
                        Next
                        WriteDebug("Arduino Q msg: " & CommandTekst)

                    Case Else
                        strbyte = String.Empty

                        For ind = 0 To CommandBytes.Length - 1
                            strbyte = strbyte & CommandBytes(ind).ToString & " "
                        Next
                        WriteDebug("Arduino msg: " & strbyte)

                End Select

            Else
                'Badly formatted command
                Dim TekstData As String = String.Empty
                Dim StrPointer As Integer
                ' Starts at index 1 and joins the numbers with no separator, so the logged text
                ' cannot be split back into bytes.
                For StrPointer = 1 To CommandBytes.Length - 1
                    TekstData &= CommandBytes(StrPointer).ToString
                Next StrPointer
                WriteDebug("Error:bad commandformat received: " & TekstData)
            End If
        Catch ex As Exception
            WriteDebug("Error:bad commandformat received")
        End Try

    End Sub


#End Region

#Region "Watchdog"
    ''' <summary>
    ''' Fires once per timer: the timer is stopped and disposed here, so after ConnectionLost no
    ''' more watchdog events occur until an H frame creates a new timer.
    ''' </summary>
    Private Sub WatchdogTimerElaped(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles WatchDogTimer.Elapsed
        RaiseEvent ConnectionLost()
        'Stop watchdog
        If Not IsNothing(WatchDogTimer) Then
            WatchDogTimer.Stop()
            WatchDogTimer.Dispose()
        End If
    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' Every diagnostic in the class is routed through this one event; it is raised on whatever
    ''' thread found the problem, including timer and serial worker threads.
    ''' </summary>
    Private Sub WriteDebug(ByVal Message As String)
        RaiseEvent LogMessageReceived(Message)
    End Sub


#End Region

End Class
