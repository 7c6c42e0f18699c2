' Stand-in for the Arduino board, which is a device and is not rebuilt here. It plays the board on
' its end of the cable (a socat pty) with the frames that the library sends and reads: it prints
' each command frame it receives, answers the watchdog command with an H frame and then sends one
' every second, answers V with a D frame and W with an A frame from its simulated pins, and sends
' the frames of the digital and analog triggers when a typed line changes an input.
' Typed lines: d PORT VALUE, a PORT VALUE, q TEXT, quit.
Imports System.IO.Ports

Module Board
    Private Port As SerialPort
    Private ReadOnly Digital(13) As Integer
    Private ReadOnly Analog(5) As Integer
    Private ReadOnly DigitalTrigger(13) As Boolean
    Private ReadOnly AnalogThreshold(5) As Integer
    Private Started As Boolean
    Private WithEvents Keepalive As New Timers.Timer(1000)
    Private Const Usage As String = "Type: d PORT VALUE, a PORT VALUE, q TEXT, quit"

    Sub Main(Args() As String)
        Port = New SerialPort(Args(0), 9600)
        Port.Open()
        Dim Reader As New Threading.Thread(AddressOf ReadCommands) With {.IsBackground = True}
        Reader.Start()
        Console.WriteLine("Board on " & Args(0) & ". " & Usage)
        Do
            Dim Line = Console.ReadLine()
            If Line Is Nothing OrElse Line.Trim() = "quit" Then Exit Do
            Dim Words = Line.Trim().Split({" "c}, 3, StringSplitOptions.RemoveEmptyEntries)
            Try
                Select Case Words(0)
                    Case "d"
                        SetDigital(CInt(Words(1)), CInt(Words(2)))
                    Case "a"
                        SetAnalog(CInt(Words(1)), CInt(Words(2)))
                    Case "q"
                        Send({81}.Concat(Text.Encoding.ASCII.GetBytes(Line.Trim().Substring(2)).Select(Function(B) CInt(B))).ToArray())
                    Case Else
                        Console.WriteLine(Usage)
                End Select
            Catch ex As Exception
                Console.WriteLine("Not understood: " & ex.Message)
            End Try
        Loop
        Keepalive.Stop()
        Port.Close()
    End Sub

    Private Sub SetDigital(Pin As Integer, Value As Integer)
        Dim Changed = Digital(Pin) <> Value
        Digital(Pin) = Value
        If Changed And DigitalTrigger(Pin) Then Send(68, Pin, Value)
    End Sub

    Private Sub SetAnalog(Pin As Integer, Value As Integer)
        Dim Triggered = AnalogThreshold(Pin) > 0 And Math.Abs(Value - Analog(Pin)) >= AnalogThreshold(Pin)
        Analog(Pin) = Value
        If Triggered Then SendAnalog(Pin)
    End Sub

    Private Sub SendAnalog(Pin As Integer)
        Send(65, Pin, Analog(Pin) \ 256, Analog(Pin) Mod 256)
    End Sub

    ''' <summary>Reads the five-byte command frames, 40 code port data 41, and answers them.</summary>
    Private Sub ReadCommands()
        Dim Frame(4) As Byte
        Do
            Frame(0) = Port.ReadByte()
            If Frame(0) <> 40 Then Continue Do
            For Index = 1 To 4
                Frame(Index) = Port.ReadByte()
            Next
            Console.WriteLine("received: " & String.Join(" ", Frame))
            Select Case Frame(1)
                Case 0
                    Started = True
                    Send(72)
                    Keepalive.Start()
                Case 84
                    DigitalTrigger(Frame(2)) = Frame(3) = 1
                Case 83
                    AnalogThreshold(Frame(2)) = Frame(3)
                Case 86
                    Send(68, Frame(2), Digital(Frame(2)))
                Case 87
                    SendAnalog(Frame(2))
            End Select
        Loop
    End Sub

    Private Sub KeepaliveElapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles Keepalive.Elapsed
        Send(72)
    End Sub

    ''' <summary>Sends ( the bytes ) once the watchdog command has come, as a board does once the port opens.</summary>
    Private Sub Send(ParamArray Bytes() As Integer)
        If Not Started Then Return
        Dim Frame = {40}.Concat(Bytes).Concat({41}).Select(Function(B) CByte(B)).ToArray()
        SyncLock Port
            Port.Write(Frame, 0, Frame.Length)
        End SyncLock
    End Sub
End Module
