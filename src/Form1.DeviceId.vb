' Reads the device's hardware identifier through a kernel control call, turns its bytes into a
' dash-grouped code, and evaluates space-separated postfix arithmetic. GetDeviceID builds the
' control code, retries with a larger buffer until the call succeeds, then hex-encodes two byte
' ranges and folds each hex pair into one character.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports GpsToolsNETcf

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Const ERROR_NOT_SUPPORTED As Integer = 50
    Private Const ERROR_INSUFFICIENT_BUFFER As Integer = 122
    Private IOCTL_HAL_GET_DEVICEID As Integer

    Public Shared Sub Main()
        Try
            Application.Run(New Form1())
        Catch ex As Exception
            ' An exception that ends Application.Run (under Mono, one from a timer tick) is shown
            ' before the program closes.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Function GetDeviceID() As String
        Dim bFinished As Boolean
        Dim cbOutBuffer As Integer
        Const PresetIDOffset As Integer = 4
        Const GUIDOffset As Integer = 12
        Dim PresetIDSize, PresetIDBigEndianOffset, GUIDSize, GUIDBigEndianOffset, iByten As Integer
        Dim PresetID, PresetID8 As String
        Dim nBytesReturned As Integer
        Dim OutBuffer(19) As Byte
        METHOD_BUFFERED = 0
        FILE_ANY_ACCESS = 0
        FILE_DEVICE_HAL = &H101
        ' FILE_DEVICE_HAL=&H101 shifted 16 plus function 21 shifted 2 gives &H01010054.
        IOCTL_HAL_GET_DEVICEID = (FILE_DEVICE_HAL << 16) Or (FILE_ANY_ACCESS << 14) Or (21 << 2) Or METHOD_BUFFERED
        bFinished = False
        cbOutBuffer = OutBuffer.Length
        ' The first four bytes tell the call how large the buffer is.
        BitConverter.GetBytes(cbOutBuffer).CopyTo(OutBuffer, 0)
        nBytesReturned = 0
        While Not bFinished
            If KernelIoControl(IOCTL_HAL_GET_DEVICEID, IntPtr.Zero, 0, OutBuffer, cbOutBuffer, nBytesReturned) Then
                bFinished = True
            Else
                Dim nError As Integer = Marshal.GetLastWin32Error()
                Select Case nError

                Case ERROR_NOT_SUPPORTED
                    Throw New NotSupportedException("IOCTL_HAL_GET_DEVICEID is not supported on this device", _
                      New Win32Exception(nError))
                Case ERROR_INSUFFICIENT_BUFFER
                    ' On this error the call has written the needed size into the first four
                    ' bytes; the new array has one byte more than that size, and its own size is
                    ' written back before retrying.
                    cbOutBuffer = BitConverter.ToInt32(OutBuffer, 0)
                    OutBuffer = New Byte(cbOutBuffer) {}
                    BitConverter.GetBytes(cbOutBuffer).CopyTo(OutBuffer, 0)
                Case Else
                    Throw New Win32Exception(nError, "Unexpected error")
                End Select
            End If
        End While

        ' The header holds offset and length pairs at bytes 4–11 (preset ID) and 12–19 (GUID),
        ' with offsets counted from the buffer's start.
        PresetIDBigEndianOffset = BitConverter.ToInt32(OutBuffer, PresetIDOffset)
        PresetIDSize = BitConverter.ToInt32(OutBuffer, PresetIDOffset + 4)
        GUIDBigEndianOffset = BitConverter.ToInt32(OutBuffer, GUIDOffset)
        GUIDSize = BitConverter.ToInt32(OutBuffer, GUIDOffset + 4)

        Dim sb As New System.Text.StringBuilder
        For iByten = PresetIDBigEndianOffset To PresetIDBigEndianOffset + PresetIDSize - 1
            sb.Append(String.Format("{0:X2}", OutBuffer(iByten)))
        Next
        For iByten = GUIDBigEndianOffset To GUIDBigEndianOffset + GUIDSize - 1

            sb.Append(String.Format("{0:X2}", OutBuffer(iByten)))
        Next
        PresetID = sb.ToString()

        PresetID8 = "" ' reformats the device number to xxxx-xxxx-xxxx-xxxx
        For iByten = 0 To PresetID.Length - 1 Step 2
            ' Each pair of hex characters is averaged and incremented; a result below '0' or
            ' between '9' and 'A' is shifted 24 higher. For "1A": (49+65)\2+1=58, which falls in
            ' the gap, so Chr(82)="R"; "00" gives "1".
            If (Asc(PresetID(iByten)) + Asc(PresetID(iByten + 1))) \ 2 + 1 < 48 Or _
            (Asc(PresetID(iByten)) + Asc(PresetID(iByten + 1))) \ 2 + 1 > 57 And _
            (Asc(PresetID(iByten)) + Asc(PresetID(iByten + 1))) \ 2 + 1 < 65 Then
                PresetID8 += Chr((Asc(PresetID(iByten)) + Asc(PresetID(iByten + 1))) \ 2 + 25)
            Else
                PresetID8 += Chr((Asc(PresetID(iByten)) + Asc(PresetID(iByten + 1))) \ 2 + 1)
            End If
            ' iByten of 6, 14, 22… puts a dash after every fourth output character, but never
            ' after the last.
            If (iByten > 0) And ((iByten + 2) Mod 8 = 0) And iByten < PresetID.Length - 3 Then PresetID8 += "-"
        Next
        Return PresetID8
    End Function

    ''' <summary>
    ''' Operands are pushed as strings and converted when popped.
    ''' </summary>
    Public Function Parse_RPN(ByVal Equation As String) As Double
        Dim ResStack As New Stack
        Dim Token() As String = Equation.Split(New Char() {" "c})
        Dim Op1 As Double
        Dim Op2 As String
        Dim i As Integer
        For i = 0 To Token.GetUpperBound(0)
            If IsNumeric(Token(i)) Then
                ResStack.Push(Token(i))  'Push numbers onto the stack
            Else
                ' The right operand is popped first, so "3 4 -" gives 3-4=-1. An unrecognised
                ' operator pops that operand and pushes nothing; a pop from an empty stack throws.
                Op1 = CDbl(ResStack.Pop())
                Op2 = Token(i)
                Select Case Op2
                    Case "+"
                        ResStack.Push(CDbl(ResStack.Pop) + Op1)
                    Case "-"
                        ResStack.Push(CDbl(ResStack.Pop) - Op1)
                    Case "*"
                        ResStack.Push(CDbl(ResStack.Pop) * Op1)
                    Case "/"
                        ResStack.Push(CDbl(ResStack.Pop) / Op1)
                End Select
            End If
        Next
        Parse_RPN = CDbl(ResStack.Pop())

    End Function

End Class
