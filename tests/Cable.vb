Imports System.IO
Imports System.IO.Ports

''' <summary>
''' A cable for one test: a socat pty pair in a folder of its own, one end linked there as Com8 for
''' the library, the other opened with SerialPort so that the test plays the board on it.
''' </summary>
Public Class Cable
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Board As SerialPort
    Private ReadOnly Socat As Process

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Socat = Process.Start("socat", "pty,raw,echo=0,link=" & ComPort & " pty,raw,echo=0,link=" & Folder & "/board")
        Try
            If Not WaitFor(Function() File.Exists(ComPort) And File.Exists(Folder & "/board")) Then
                Throw New TimeoutException("socat made no pty pair")
            End If
            Board = New SerialPort(Folder & "/board", 9600) With {.ReadTimeout = 5000}
            Board.Open()
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Public ReadOnly Property ComPort As String
        Get
            Return Folder & "/Com8"
        End Get
    End Property

    Public Sub Send(ParamArray Bytes() As Byte)
        Board.Write(Bytes, 0, Bytes.Length)
    End Sub

    ''' <summary>Reads exactly Count bytes from the board's end.</summary>
    Public Function Receive(Count As Integer) As Byte()
        Dim Bytes(Count - 1) As Byte
        Dim Done As Integer = 0
        While Done < Count
            Done += Board.Read(Bytes, Done, Count - Done)
        End While
        Return Bytes
    End Function

    ''' <summary>
    ''' Waits until Condition holds, at most Milliseconds, and lets the form's message loop run
    ''' meanwhile. Returns whether it holds.
    ''' </summary>
    Public Shared Function WaitFor(Condition As Func(Of Boolean), Optional Milliseconds As Integer = 3000) As Boolean
        Dim Clock = Stopwatch.StartNew()
        While Not Condition()
            If Clock.ElapsedMilliseconds > Milliseconds Then Return False
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Board?.Close()
        If Not Socat.HasExited Then Socat.Kill()
        Socat.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class
