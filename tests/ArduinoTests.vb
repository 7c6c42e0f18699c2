Imports Arduino_Net
Imports Xunit

Public Class ArduinoTests

    Private Shared Function Logged(board As Arduino) As Concurrent.ConcurrentQueue(Of String)
        Dim log As New Concurrent.ConcurrentQueue(Of String)
        AddHandler board.LogMessageReceived, AddressOf log.Enqueue
        Return log
    End Function

    <Fact>
    Public Sub StartCommunicationFailsOnMissingPort()
        Dim board As New Arduino("/nonexistent/Com8")
        Dim log = Logged(board)
        Assert.False(board.StartCommunication())
        Assert.Equal({"StartCommunication: Error opening comport..."}, log)
    End Sub

    <Fact>
    Public Sub RefusedCommandsLogTheirLine()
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
End Class
