' A Windows form drives an Arduino board through the Arduino_Net library. On load it opens the
' serial link, registers handlers for the library's events and, only if StartCommunication returns
' True, configures the pins. Incoming digital and analog readings reach handlers that first move
' themselves onto the UI thread, then update labels, the log box and a slider. Buttons, a timer
' and track bars send requests and output values back to the board through the same Arduino field.
Imports System.Threading
Imports Arduino_Net.Arduino
Imports Arduino_Net


Class Main

    Private WithEvents Arduino As Arduino_Net.Arduino
    ''' <summary>
    ''' Holds the last value Button1_Click_1 wrote to pin 13, either 0 or 1.
    ''' </summary>
    Dim DigToggle As Integer = 0

    Private Sub Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Arduino = New Arduino_Net.Arduino("Com8", "9600")
        Arduino.DigitalCount = 14
        Arduino.AnalogCount = 6
        ' Pin 5, later set up as PWMOutput for Button4_Click, is among these PWM-capable pins.
        Arduino.PWMPorts = {3, 5, 6, 9, 10, 11}

        ' The handlers are attached with AddHandler, so no Handles clause in this class refers to
        ' the WithEvents field.
        AddHandler Arduino.DigitalDataReceived, AddressOf ArduinoDigitalData
        AddHandler Arduino.AnalogDataReceived, AddressOf ArduinoAnalogData
        AddHandler Arduino.LogMessageReceived, AddressOf WriteLog
        AddHandler Arduino.ConnectionLost, AddressOf ConnectionLost
        AddHandler Arduino.WatchdogReceived, AddressOf Watchdog
        ' If StartCommunication does not return True, no port is configured, but the handlers stay
        ' attached.
        If Arduino.StartCommunication() = True Then
            ' Pins 2 and 3 become triggered inputs, and ArduinoDigitalData shows their state on
            ' Label1 and Label2.
            Arduino.SetDigitalDirection(2, Arduino.DigitalDirection.Input)
            Arduino.EnableDigitalPort(2, True)
            Arduino.EnableDigitalTrigger(2, True)

            Arduino.SetDigitalDirection(3, Arduino.DigitalDirection.Input)
            Arduino.EnableDigitalPort(3, True)
            Arduino.EnableDigitalTrigger(3, True)

            Arduino.SetDigitalDirection(13, Arduino.DigitalDirection.DigitalOutput)
            Arduino.EnableDigitalPort(13, True)

            Arduino.SetDigitalDirection(5, Arduino.DigitalDirection.PWMOutput)
            Arduino.EnableDigitalPort(5, True)

            Arduino.EnableAnalogPort(1, True)
            Arduino.EnableAnalogTrigger(1, 0) ' set the trigger poll to 0 in order to be able to GetAnalogvalute when I need it.

            ' Pin 10 follows ServoTrackBar1 and pin 9 follows ServoTrackBar2.
            Arduino.EnableServoPort(9, True)
            Arduino.EnableServoPort(10, True)
        End If
    End Sub

    Public Delegate Sub WriteLogCallback(LogText As String)
    Private Sub WriteLog(LogText As String)
        ' When called off the UI thread, the method re-runs itself through Me.Invoke with the same
        ' text, so the TextBox is only touched on the form's thread.
        If TextBox1.InvokeRequired Then
            Dim d As New WriteLogCallback(AddressOf WriteLog)
            Me.Invoke(d, New Object() {LogText})
        Else
            TextBox1.Text &= LogText & vbNewLine
            ' Moving the caret to the end before ScrollToCaret keeps the newest line in view.
            TextBox1.SelectionStart = TextBox1.TextLength
            TextBox1.ScrollToCaret()

        End If
    End Sub

    Public Delegate Sub ArduinoDigitalDataCallback(PortNr As Integer, Value As Integer)
    Private Sub ArduinoDigitalData(PortNr As Integer, Value As Integer)
        ' This uses the same marshalling pattern, so the WriteLog call below already runs on the
        ' UI thread and takes WriteLog's direct branch.
        If Label1.InvokeRequired Then
            Dim d As New ArduinoDigitalDataCallback(AddressOf ArduinoDigitalData)
            Me.Invoke(d, New Object() {PortNr, Value})
        Else
            WriteLog("Digital data:  port: " & PortNr.ToString & " Value: " & Value.ToString)
            ' A value of 0 paints the label black and any other value paints it red; ports other
            ' than 2 and 3 are only logged.
            Select Case PortNr
                Case 2
                    If Value = 0 Then
                        Label1.BackColor = Color.Black
                    Else
                        Label1.BackColor = Color.Red
                    End If
                Case 3
                    If Value = 0 Then
                        Label2.BackColor = Color.Black
                    Else
                        Label2.BackColor = Color.Red
                    End If

            End Select
        End If
    End Sub

    ' This is the event that is  happening when the Arduino is sending an analog PortNr is the ID of the analog port
    'What ever you put in this event will happen when an Analog value is returned to the PC
    Public Delegate Sub ArduinoAnalogDataCallback(PortNr As Integer, Value As Integer)
    Private Sub ArduinoAnalogData(PortNr As Integer, Value As Integer)
        If Label1.InvokeRequired Then
            Dim d As New ArduinoAnalogDataCallback(AddressOf ArduinoAnalogData)
            Me.Invoke(d, New Object() {PortNr, Value})
            ' Exit Sub stops the worker-thread call before the port 1 code below, which touches
            ' controls; the invoked call runs that code instead.
            Exit Sub
        Else
            WriteLog("Analog data:  port: " & PortNr.ToString & " Value: " & Value.ToString)
            Select Case PortNr
                Case 0
                    Label3.Text = Value.ToString
            End Select
        End If

        If PortNr = 1 Then
            If Value > 50 Then
                ' For example, Value 100 gives 6787 / 97 ≈ 69.97, minus 4 ≈ 65.97, which stores as
                ' 66 in the Integer, so the label shows "66 cm". Results above 80 are capped at
                ' 80.
                Dim ValOut As Integer = (6787 / (Value - 3)) - 4
                If ValOut > 80 Then
                    ValOut = 80
                End If
                AnalogValue1.Text = ValOut.ToString & " cm"
                AnalogSlider1.Value = ValOut
            Else
                AnalogValue1.Text = "0 cm"
                AnalogSlider1.Value = 0
            End If
        End If
    End Sub

    Private Sub Watchdog()
        WriteLog("Watchdog")
    End Sub

    ' Sub that is executed in case the connection to the arduino falls away.
    Private Sub ConnectionLost()
        WriteLog("Connection is lost")
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)

    End Sub

    'Button to get the value of a IO port In this example it is digital port 2
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Any return value is discarded, and this handler updates no control itself.
        Arduino.GetDigitalValue(2)

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Arduino.GetAnalogValue(0)
    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        'Sets digit 13 to high and low
        If DigToggle = 0 Then
            DigToggle = 1
            Arduino.SetDigitalValue(13, 1)
        Else
            DigToggle = 0
            Arduino.SetDigitalValue(13, 0)
        End If
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        'Example of using PWM 
        For i As Integer = 0 To 255
            ' Pin 5 is a PWMOutput, so it receives duty values 0 through 255 and back down: 512
            ' calls in a row on the UI thread.
            Arduino.SetDigitalValue(5, i)
        Next
        For i As Integer = 255 To 0 Step -1
            Arduino.SetDigitalValue(5, i)
        Next
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        'Enable and disable the timer to poll of the value of the analog port.
        If AnalogTimer1.Enabled = False Then
            ' The trailing asterisk marks that timed polling is active.
            Button5.Text = "PollAnalogValue(1) *"
            AnalogTimer1.Enabled = True
        Else
            Button5.Text = "PollAnalogValue(1)"
            AnalogTimer1.Enabled = False
        End If
    End Sub

    Private Sub AnalogTimer1_Tick(sender As Object, e As EventArgs) Handles AnalogTimer1.Tick
        ' Each tick requests port 1, and the reply is handled by the PortNr = 1 branch of
        ' ArduinoAnalogData.
        Arduino.GetAnalogValue(1)
    End Sub

    Private Sub ServoTrackBar1_Scroll(sender As Object, e As EventArgs) Handles ServoTrackBar1.Scroll
        ServoVal1.Text = ServoTrackBar1.Value.ToString
        Arduino.SetServoValue(10, Me.ServoTrackBar1.Value)
    End Sub

    Private Sub ServoTrackBar2_Scroll(sender As Object, e As EventArgs) Handles ServoTrackBar2.Scroll
        ServoVal2.Text = ServoTrackBar2.Value.ToString
        Arduino.SetServoValue(9, Me.ServoTrackBar2.Value)
    End Sub

End Class
