' Stand-in for the GpsToolsNETcf library: only the members BrabeNex calls.
' NmeaParser reads a serial device with System.IO.Ports.SerialPort and hands each chunk of text
' to the program on the thread that created the parser. The device for COM<n> is the path in the
' environment variable BRABENEX_COM<n>, else /dev/ttyS<n-1>, so a pseudo-terminal can be the receiver.
' Mono's SerialPort sets DTR/RTS when it opens, which a pseudo-terminal refuses ("Inappropriate
' ioctl for device"); such a device is then read as a plain stream.
Imports System.IO.Ports
Imports System.Threading

Namespace GpsToolsNETcf

    Public Class License
        Public Property LicenseKey As String
    End Class

    Public Class NmeaSentence
        Implements IDisposable

        Public Sub New(ByVal text As String)
            Sentence = text
        End Sub

        Public Property Sentence As String

        Public Sub Dispose() Implements IDisposable.Dispose
            Sentence = Nothing
        End Sub
    End Class

    Public Class NmeaParser
        Public Event SentenceReceived(ByVal objSentence As NmeaSentence)

        Public Property ComPort As Integer = 1
        Public Property BaudRate As Integer = 4800

        Private ReadOnly context As SynchronizationContext = SynchronizationContext.Current
        Private port As IO.Stream
        Private reader As Thread

        Public Property PortEnabled As Boolean
            Get
                Return port IsNot Nothing
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    If port IsNot Nothing Then Return
                    Dim opened As IO.Stream
                    Try
                        Dim serial As New SerialPort(DevicePath(ComPort), BaudRate)
                        serial.ReadTimeout = 500
                        serial.Open()
                        opened = serial.BaseStream
                    Catch ex As IO.IOException
                        opened = New IO.FileStream(DevicePath(ComPort), IO.FileMode.Open, IO.FileAccess.Read)
                    End Try
                    port = opened
                    reader = New Thread(AddressOf ReadLoop)
                    reader.IsBackground = True
                    reader.Start(opened)
                ElseIf port IsNot Nothing Then
                    Dim closing As IO.Stream = port
                    port = Nothing
                    closing.Close()
                End If
            End Set
        End Property

        Public Shared Function DevicePath(ByVal comPort As Integer) As String
            Dim setting As String = Environment.GetEnvironmentVariable("BRABENEX_COM" & comPort)
            If String.IsNullOrEmpty(setting) Then Return "/dev/ttyS" & (comPort - 1)
            Return setting
        End Function

        Private Sub ReadLoop(ByVal state As Object)
            Dim opened As IO.Stream = DirectCast(state, IO.Stream)
            Dim buffer(4095) As Byte
            Do While port Is opened
                Dim count As Integer
                Try
                    count = opened.Read(buffer, 0, buffer.Length)
                Catch ex As TimeoutException
                    Continue Do
                Catch ex As Exception
                    Exit Do
                End Try
                If count > 0 Then Hand_on(System.Text.Encoding.ASCII.GetString(buffer, 0, count))
            Loop
        End Sub

        Private Sub Hand_on(ByVal text As String)
            If context Is Nothing Then
                RaiseEvent SentenceReceived(New NmeaSentence(text))
            Else
                context.Post(Sub(s) RaiseEvent SentenceReceived(New NmeaSentence(CStr(s))), text)
            End If
        End Sub
    End Class

End Namespace
