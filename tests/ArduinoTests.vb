Imports Arduino_Net
Imports Xunit

Public Class ArduinoTests

    ''' <summary>
    ''' Collects log lines in the order the board raises them, and only lines raised after this
    ''' call. A concurrent queue lets the test read it while lines may still be added from another
    ''' thread.
    ''' </summary>
    Private Shared Function Logged(board As Arduino) As Concurrent.ConcurrentQueue(Of String)
        Dim log As New Concurrent.ConcurrentQueue(Of String)
        AddHandler board.LogMessageReceived, AddressOf log.Enqueue
        Return log
    End Function

    <Fact>
    Public Sub StartCommunicationFailsOnMissingPort()
        ' No device exists at this path, so opening must fail. StartCommunication is expected to
        ' return False and to log exactly one line.
        Dim board As New Arduino("/nonexistent/Com8")
        Dim log = Logged(board)
        Assert.False(board.StartCommunication())
        Assert.Equal({"StartCommunication: Error opening comport..."}, log)
    End Sub

    <Fact>
    Public Sub RefusedCommandsLogTheirLine()
        ' No port is given or opened, so a refused call can only show up in the log. Each of the
        ' sixteen calls breaks one range and is expected to log exactly one line, in call order.
        ' The other tests show the accepted side: port 13, analog ports 0 and 1, servo ports 9 and
        ' 10, servo value 179 and PWM on port 5.
        Dim board As New Arduino()
        Dim log = Logged(board)
        board.SetDigitalDirection(14, Arduino.DigitalDirection.Input)
        board.SetDigitalDirection(4, Arduino.DigitalDirection.PWMOutput)
        board.SetDigitalValue(14, 0)
        board.SetDigitalValue(13, 2)
        board.SetDigitalValue(5, 256)
        board.EnableDigitalPort(14, True)
        board.EnableAnalogPort(6, True)
        board.EnableServoPort(8, True)
        board.SetServoValue(9, 180)
        board.SetServoValue(9, -1)
        board.SetServoValue(8, 90)
        board.EnableDigitalTrigger(14, True)
        board.EnableAnalogTrigger(6, 0)
        board.EnableAnalogTrigger(1, 256)
        board.GetDigitalValue(14)
        board.GetAnalogValue(6)
        Assert.Equal({
            "SetDigitalDirection: Port 14 is not allowed",
            "SetDigitalDirection: Unable to set port 4 to PWM",
            "SetDigitalValue: Port 14 is not allowed",
            "SetDigitalValue: Port 13 value 2 not allowed",
            "SetDigitalValue: Port 5 value 256 not allowed",
            "EnableDigitalPort: Port 14 is not allowed",
            "EnableAnalogPort: Port 6 is not allowed",
            "EnableServoPort: Port 8 is not allowed",
            "SetServoValue: Port 9 value 180 not allowed",
            "SetServoValue: Port 9 value -1 not allowed",
            "SetServoValue: Port 8 value 90 not allowed",
            "EnableDigitalTrigger: Port 14 is not allowed",
            "EnableAnalogTrigger: Port 6 is not allowed",
            "EnableAnalogTrigger: Port 1 value 256 not allowed",
            "GetDigitalValue: Port 14 is not allowed",
            "GetAnalogValue: Port 6 is not allowed"}, log)
    End Sub

    ''' <summary>
    ''' Starts the library on the cable as ArduinoTest does: it logs that the port is open and sends
    ''' two watchdog frames.
    ''' </summary>
    Private Shared Function Connect(Cable As Cable) As Arduino
        Dim Board As New Arduino(Cable.ComPort, "9600")
        Dim log = Logged(Board)
        Assert.True(Board.StartCommunication())
        Assert.Equal({"StartCommunication: Serial port is open"}, log)
        ' The two code-0 frames are read off the cable here. That way each test's later Receive
        ' sees only the frames its own commands send.
        Assert.Equal(New Byte() {40, 0, 0, 0, 41, 40, 0, 0, 0, 41}, Cable.Receive(10))
        Return Board
    End Function

    <Fact>
    Public Sub StartCommunicationOpensThePortAndSendsTwoWatchdogFrames()
        Using Cable As New Cable()
            Connect(Cable)
        End Using
    End Sub

    <Fact>
    Public Sub EachCommandSendsItsFrame()
        Using Cable As New Cable()
            Dim Board = Connect(Cable)
            ' Every command is one five-byte frame, 40 code port data 41. Direction data is 0 for
            ' input, 1 for digital output and 2 for PWM, and queries 86 and 87 carry data 0.
            ' SetDigitalValue(13, 2) is refused and sends nothing, which is why eighteen calls
            ' yield seventeen frames, 85 bytes.
            Board.SetDigitalDirection(2, Arduino.DigitalDirection.Input)
            Board.SetDigitalDirection(13, Arduino.DigitalDirection.DigitalOutput)
            Board.SetDigitalDirection(5, Arduino.DigitalDirection.PWMOutput)
            Board.SetDigitalValue(13, 1)
            Board.SetDigitalValue(13, 2)
            Board.SetDigitalValue(5, 200)
            Board.EnableDigitalPort(2, True)
            Board.EnableDigitalPort(2, False)
            Board.EnableAnalogPort(1, True)
            Board.EnableAnalogPort(1, False)
            Board.EnableServoPort(9, True)
            Board.EnableServoPort(9, False)
            Board.SetServoValue(10, 179)
            Board.EnableDigitalTrigger(3, True)
            Board.EnableDigitalTrigger(3, False)
            Board.EnableAnalogTrigger(1, 20)
            Board.GetDigitalValue(2)
            Board.GetAnalogValue(0)
            Assert.Equal(New Byte() {
                40, 82, 2, 0, 41, 40, 82, 13, 1, 41, 40, 82, 5, 2, 41,
                40, 80, 13, 1, 41, 40, 80, 5, 200, 41,
                40, 68, 2, 1, 41, 40, 68, 2, 0, 41,
                40, 65, 1, 1, 41, 40, 65, 1, 0, 41,
                40, 81, 9, 1, 41, 40, 81, 9, 0, 41,
                40, 79, 10, 179, 41,
                40, 84, 3, 1, 41, 40, 84, 3, 0, 41,
                40, 83, 1, 20, 41,
                40, 86, 2, 0, 41,
                40, 87, 0, 0, 41}, Cable.Receive(85))
        End Using
    End Sub

    <Fact>
    Public Sub WhatTheBoardSendsRaisesItsEvents()
        Using Cable As New Cable()
            Dim Board = Connect(Cable)
            ' This queue is subscribed after Connect, so it misses the open line and holds only
            ' what the frames below cause.
            Dim log = Logged(Board)
            Dim Data As New Concurrent.ConcurrentQueue(Of String)
            AddHandler Board.DigitalDataReceived, Sub(Port, Value) Data.Enqueue("D" & Port & "=" & Value)
            AddHandler Board.AnalogDataReceived, Sub(Port, Value) Data.Enqueue("A" & Port & "=" & Value)

            ' A digital frame is five bytes. The analog frame carries a sixth, its value as high
            ' byte then low byte, so 2 and 10 give 2*256+10 = 522.
            Cable.Send(40, 68, 2, 1, 41)
            Cable.Send(40, 65, 1, 2, 10, 41)
            ' The bytes before the start byte 40 must be skipped without an event.
            Cable.Send(7, 7, 40, 68, 3, 0, 41)
            ' A frame cut in two, with a 200 ms pause between its halves, must still be joined
            ' into D2=0 once its end byte arrives.
            Cable.Send(40, 68, 2)
            Threading.Thread.Sleep(200)
            Cable.Send(0, 41)
            Assert.True(Cable.WaitFor(Function() Data.Count = 4))
            Assert.Equal({"D2=1", "A1=522", "D3=0", "D2=0"}, Data)

            ' More bytes than the buffer holds at once, and a start byte followed by noise that fills it.
            Cable.Send(Enumerable.Repeat(New Byte() {40, 65, 1, 1, 7, 41}, 6).SelectMany(Function(Frame) Frame).ToArray())
            ' A start byte followed by thirty noise bytes must give no event, and the valid frame
            ' after it must still decode as D3=1. That makes eleven events in all, with the six
            ' analog frames before it each reading 1*256+7 = 263.
            Cable.Send(New Byte() {40}.Concat(Enumerable.Repeat(CByte(7), 30)).ToArray())
            Cable.Send(40, 68, 3, 1, 41)
            Assert.True(Cable.WaitFor(Function() Data.Count = 11))
            Assert.Equal(Enumerable.Repeat("A1=263", 6).Concat({"D3=1"}), Data.Skip(4))

            ' A code 81 frame is logged with its bytes as a Q message, and the unknown code 90 is
            ' logged as a raw frame. A D frame with no port and value is reported as a bad format.
            ' Each byte list ends with a trailing space.
            Cable.Send(40, 81, 104, 105, 41)
            Cable.Send(40, 90, 1, 41)
            Cable.Send(40, 68, 41)
            Assert.True(Cable.WaitFor(Function() log.Count = 3))
            Assert.Equal({"Arduino Q msg: 40 81 104 105 41 ", "Arduino msg: 40 90 1 41 ", "Error:bad commandformat received"}, log)
        End Using
    End Sub

    <Fact>
    Public Sub KeepaliveRestartsTheWatchdogAndItsLackLosesTheConnection()
        Using Cable As New Cable()
            Dim Board = Connect(Cable)
            Dim Events As New Concurrent.ConcurrentQueue(Of String)
            AddHandler Board.WatchdogReceived, Sub() Events.Enqueue("H")
            AddHandler Board.ConnectionLost, Sub() Events.Enqueue("lost")
            ' The connection must not be lost during three seconds without H, since the first
            ' event has to be H. After the H, ConnectionLost is expected 4.5 to 6.5 s later, timed
            ' from just after the send.
            Threading.Thread.Sleep(3000)
            Cable.Send(40, 72, 41)
            Dim Clock = Stopwatch.StartNew()
            Assert.True(Cable.WaitFor(Function() Events.Count = 1))
            Assert.True(Cable.WaitFor(Function() Events.Count = 2, 8000))
            Assert.InRange(Clock.ElapsedMilliseconds, 4500, 6500)
            ' Waiting 5.5 s more checks that the loss is raised once and that nothing else follows
            ' it.
            Threading.Thread.Sleep(5500)
            Assert.Equal({"H", "lost"}, Events)
        End Using
    End Sub
End Class
