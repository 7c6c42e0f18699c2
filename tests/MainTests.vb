Imports System.Drawing
Imports System.Windows.Forms
Imports Arduino_Test
Imports Xunit

' The form tests change the current folder and wait on timers: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the form over a cable: it clicks the form's buttons and checks the frames they send.
''' Checks on the form's controls wait through Cable.WaitFor, which pumps messages meanwhile.
''' </summary>
Public Class MainTests

    ''' <summary>
    ''' Shows Main in the cable's folder, where Com8 is the cable's end, and reads what its start
    ''' sends: the two watchdog frames, then the configuration in order.
    ''' </summary>
    Private Shared Function Open(Cable As Cable) As Main
        Dim Form As New Main()
        Dim Before = Environment.CurrentDirectory
        ' The form is expected to open Com8 relative to the current folder during Show. The folder
        ' is therefore switched only around Show and restored in Finally even when Show throws, so
        ' later tests do not run in a folder that gets deleted.
        Environment.CurrentDirectory = Cable.Folder
        Try
            Form.Show()
        Finally
            Environment.CurrentDirectory = Before
        End Try
        ' Sixteen frames, 80 bytes. Pins 2 and 3 are set as inputs, enabled and given digital
        ' triggers. Pin 13 is set as digital output and pin 5 as PWM, both enabled. Analog port 1
        ' is enabled with threshold 0, and servo ports 9 and 10 are enabled.
        Assert.Equal(New Byte() {
            40, 0, 0, 0, 41, 40, 0, 0, 0, 41,
            40, 82, 2, 0, 41, 40, 68, 2, 1, 41, 40, 84, 2, 1, 41,
            40, 82, 3, 0, 41, 40, 68, 3, 1, 41, 40, 84, 3, 1, 41,
            40, 82, 13, 1, 41, 40, 68, 13, 1, 41,
            40, 82, 5, 2, 41, 40, 68, 5, 1, 41,
            40, 65, 1, 1, 41, 40, 83, 1, 0, 41,
            40, 81, 9, 1, 41, 40, 81, 10, 1, 41}, Cable.Receive(80))
        Return Form
    End Function

    <Fact>
    Public Sub StartConnectsAndConfiguresTheBoard()
        ' Using disposes in reverse order, so the form closes before its cable's pty pair goes
        ' away.
        Using Cable As New Cable(), Form = Open(Cable)
            Assert.Equal("StartCommunication: Serial port is open" & vbNewLine, Form.TextBox1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DigitalInputsLightTheirLabelsAndTheLogShowsTheLink()
        Using Cable As New Cable(), Form = Open(Cable)
            ' Both frames go in one write; pin 2 drives Label1 and pin 3 drives Label2.
            Cable.Send(40, 68, 2, 1, 41, 40, 68, 3, 1, 41)
            Assert.True(Cable.WaitFor(Function() Form.Label1.BackColor = Color.Red And Form.Label2.BackColor = Color.Red))
            Cable.Send(40, 68, 2, 0, 41, 40, 68, 3, 0, 41)
            Assert.True(Cable.WaitFor(Function() Form.Label1.BackColor = Color.Black And Form.Label2.BackColor = Color.Black))
            Assert.Contains("Digital data:  port: 3 Value: 0", Form.TextBox1.Text)

            ' One H frame is sent and then no more, so the form should report the loss within
            ' seven seconds.
            Cable.Send(40, 72, 41)
            Assert.True(Cable.WaitFor(Function() Form.TextBox1.Text.Contains("Watchdog")))
            Assert.True(Cable.WaitFor(Function() Form.TextBox1.Text.Contains("Connection is lost"), 7000))
        End Using
    End Sub

    <Fact>
    Public Sub ReadButtonsAskForTheirPortsAndLabel3ShowsAnalogPort0()
        Using Cable As New Cable(), Form = Open(Cable)
            ' Button2 asks for digital port 2 and Button3 for analog port 0; the answer 2*256+10
            ' should show as 522.
            Form.Button2.PerformClick()
            Form.Button3.PerformClick()
            Assert.Equal(New Byte() {40, 86, 2, 0, 41, 40, 87, 0, 0, 41}, Cable.Receive(10))
            Cable.Send(40, 65, 0, 2, 10, 41)
            Assert.True(Cable.WaitFor(Function() Form.Label3.Text = "522"))
        End Using
    End Sub

    <Fact>
    Public Sub Button1TogglesPin13()
        Using Cable As New Cable(), Form = Open(Cable)
            ' Two clicks are expected to send value 1, then value 0, to pin 13.
            Form.Button1.PerformClick()
            Form.Button1.PerformClick()
            Assert.Equal(New Byte() {40, 80, 13, 1, 41, 40, 80, 13, 0, 41}, Cable.Receive(10))
        End Using
    End Sub

    <Fact>
    Public Sub Button4CyclesPin5UpAndDown()
        Using Cable As New Cable(), Form = Open(Cable)
            Form.Button4.PerformClick()
            ' One click sends 512 frames, 0 up to 255 then 255 back down to 0. Both 255 and 0
            ' therefore appear twice, for 512*5 = 2560 bytes.
            Dim Values = Enumerable.Range(0, 256).Concat(Enumerable.Range(0, 256).Reverse())
            Assert.Equal(Values.SelectMany(Function(V) New Byte() {40, 80, 5, CByte(V), 41}), Cable.Receive(2560))
        End Using
    End Sub

    <Fact>
    Public Sub Button5PollsAnalogPort1AndItsReadingShowsADistance()
        Using Cable As New Cable(), Form = Open(Cable)
            Form.Button5.PerformClick()
            Assert.True(Form.AnalogTimer1.Enabled)
            Assert.Equal("PollAnalogValue(1) *", Form.Button5.Text)
            ' The poll timer's first request can take a moment, so the test waits for a whole
            ' frame before reading it.
            Assert.True(Cable.WaitFor(Function() Cable.Board.BytesToRead >= 5))
            Assert.Equal(New Byte() {40, 87, 1, 0, 41}, Cable.Receive(5))
            Form.Button5.PerformClick()
            Assert.False(Form.AnalogTimer1.Enabled)
            Assert.Equal("PollAnalogValue(1)", Form.Button5.Text)

            ' Each pair is a low byte, sent with high byte 0, and the centimetres the form should
            ' show for it. The slider must hold the same number.
            For Each Reading In {(100, 66), (51, 80), (50, 0)}
                Cable.Send(40, 65, 1, 0, CByte(Reading.Item1), 41)
                Assert.True(Cable.WaitFor(Function() Form.AnalogValue1.Text = Reading.Item2 & " cm"), Reading.ToString())
                Assert.Equal(Reading.Item2, Form.AnalogSlider1.Value)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ServoSlidersDrivePins10And9()
        Using Cable As New Cable(), Form = Open(Cable)
            ' Setting Value does not raise Scroll and OnScroll is protected, so it is called by
            ' reflection. ServoTrackBar1 is expected to drive pin 10 and ServoTrackBar2 pin 9.
            Dim OnScroll = GetType(TrackBar).GetMethod("OnScroll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Form.ServoTrackBar1.Value = 120
            OnScroll.Invoke(Form.ServoTrackBar1, {EventArgs.Empty})
            Form.ServoTrackBar2.Value = 30
            OnScroll.Invoke(Form.ServoTrackBar2, {EventArgs.Empty})
            Assert.Equal(New Byte() {40, 79, 10, 120, 41, 40, 79, 9, 30, 41}, Cable.Receive(10))
            Assert.Equal("120", Form.ServoVal1.Text)
            Assert.Equal("30", Form.ServoVal2.Text)
        End Using
    End Sub
End Class
