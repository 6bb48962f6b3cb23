' Buffers incoming NMEA text into five small per-type queues and hands the sentences out oldest
' first. The parser event joins any unfinished tail left from the previous chunk with the new
' text. It cuts out each GPRMC, GPGGA, GPGSA, GPGSV and GPVTG sentence that has a "*", and pushes
' it through the matching Add_Sentence_ method, which logs and appends it. The Next_Sentence_
' functions then dequeue. The arrays and their _poi counters are shared state: each counter is the
' index of the newest entry, so both kinds of method must agree on it.
Imports GpsToolsNETcf
Imports Microsoft.WindowsCE.Forms

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Unfinished text from the end of the previous chunk, starting at its last "$". It is
    ''' prepended to the next chunk so that a sentence split across two events is still found.
    ''' </summary>
    Public From_Last_Sentence As String


    ''' <summary>
    ''' The Add and Next methods index each queue array from 0 to 4, so it needs at least five
    ''' elements. Slots past the counter can hold stale copies left behind by shifting.
    ''' </summary>
    Public GPRMC_Sentence() As String
    Public GPGGA_Sentence() As String
    Public GPGSA_Sentence() As String
    Public GPGSV_Sentence() As String
    Public GPVTG_Sentence() As String

    ''' <summary>
    ''' Index of the newest queued entry in the matching array. -1 means empty and 0 means one
    ''' entry; the Add and Next methods keep it between -1 and 4.
    ''' </summary>
    Public GPRMC_poi As Integer
    Public GPGGA_poi As Integer
    Public GPGSA_poi As Integer
    Public GPGSV_poi As Integer
    Public GPVTG_poi As Integer


    Public nmea_replay_filename As String
    Public NMEA_active As Boolean

    ''' <summary>
    ''' Logs the sentence, then appends it, dropping the oldest when the queue is full. Example:
    ''' with poi 4 holding A..E, adding F raises poi to 5, shifts to B,C,D,E, sets poi back to 4 and
    ''' stores F, leaving B..F. An exception inside the Try is swallowed and the sentence is not
    ''' queued.
    ''' </summary>
    Public Sub Add_Sentence_GPRMC(ByVal GPS_Sent As String)
        NMEA_logging(GPS_Sent)
        Try

            GPRMC_poi = GPRMC_poi + 1
            If GPRMC_poi = 5 Then
                For i = 1 To 4
                    GPRMC_Sentence(i - 1) = GPRMC_Sentence(i)
                Next
                GPRMC_poi = 4
            End If
            GPRMC_Sentence(GPRMC_poi) = GPS_Sent

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same five-slot drop-oldest queue as Add_Sentence_GPRMC, for GPGGA text.
    ''' </summary>
    Public Sub Add_Sentence_GPGGA(ByVal GPS_Sent As String)
        NMEA_logging(GPS_Sent)
        Try

            GPGGA_poi = GPGGA_poi + 1
            If GPGGA_poi = 5 Then
                For i = 1 To 4
                    GPGGA_Sentence(i - 1) = GPGGA_Sentence(i)
                Next
                GPGGA_poi = 4
            End If
            GPGGA_Sentence(GPGGA_poi) = GPS_Sent

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same five-slot drop-oldest queue, for GPGSA text.
    ''' </summary>
    Public Sub Add_Sentence_GPGSA(ByVal GPS_Sent As String)
        NMEA_logging(GPS_Sent)
        Try

            GPGSA_poi = GPGSA_poi + 1
            If GPGSA_poi = 5 Then
                For i = 1 To 4
                    GPGSA_Sentence(i - 1) = GPGSA_Sentence(i)
                Next
                GPGSA_poi = 4
            End If
            GPGSA_Sentence(GPGSA_poi) = GPS_Sent

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same five-slot drop-oldest queue, for GPGSV text.
    ''' </summary>
    Public Sub Add_Sentence_GPGSV(ByVal GPS_Sent As String)
        NMEA_logging(GPS_Sent)
        Try

            GPGSV_poi = GPGSV_poi + 1
            If GPGSV_poi = 5 Then
                For i = 1 To 4
                    GPGSV_Sentence(i - 1) = GPGSV_Sentence(i)
                Next
                GPGSV_poi = 4
            End If
            GPGSV_Sentence(GPGSV_poi) = GPS_Sent

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same five-slot drop-oldest queue, for GPVTG text.
    ''' </summary>
    Public Sub Add_Sentence_GPVTG(ByVal GPS_Sent As String)
        NMEA_logging(GPS_Sent)
        Try

            GPVTG_poi = GPVTG_poi + 1
            If GPVTG_poi = 5 Then
                For i = 1 To 4
                    GPVTG_Sentence(i - 1) = GPVTG_Sentence(i)
                Next
                GPVTG_poi = 4
            End If
            GPVTG_Sentence(GPVTG_poi) = GPS_Sent

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Dequeues the oldest entry. With poi 2 holding A,B,C it returns A, shifts to B,C (index 2
    ''' keeps a stale C) and sets poi to 1. At poi 0 it returns index 0 and marks the queue empty
    ''' with -1; once empty it returns "". If an exception is caught, the function returns Nothing.
    ''' </summary>
    Public Function Next_Sentence_GPRMC() As String
        Try
            If GPRMC_poi > 0 Then
                Dim ns As String = GPRMC_Sentence(0)
                For i = 0 To GPRMC_poi - 1
                    GPRMC_Sentence(i) = GPRMC_Sentence(i + 1)
                Next
                GPRMC_poi = GPRMC_poi - 1
                Return ns
            ElseIf GPRMC_poi = 0 Then
                GPRMC_poi = -1
                Return GPRMC_Sentence(0)
            Else
                Return ""
            End If

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Same dequeue as Next_Sentence_GPRMC, for the GPGSV queue.
    ''' </summary>
    Public Function Next_Sentence_GPGSV() As String
        Try
            If GPGSV_poi > 0 Then
                Dim ns As String = GPGSV_Sentence(0)
                For i = 0 To GPGSV_poi - 1
                    GPGSV_Sentence(i) = GPGSV_Sentence(i + 1)
                Next
                GPGSV_poi = GPGSV_poi - 1
                Return ns
            ElseIf GPGSV_poi = 0 Then
                GPGSV_poi = -1
                Return GPGSV_Sentence(0)
            Else
                Return ""
            End If

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Same dequeue, for the GPGGA queue.
    ''' </summary>
    Public Function Next_Sentence_GPGGA() As String
        Try
            If GPGGA_poi > 0 Then
                Dim ns As String = GPGGA_Sentence(0)
                For i = 0 To GPGGA_poi - 1
                    GPGGA_Sentence(i) = GPGGA_Sentence(i + 1)
                Next
                GPGGA_poi = GPGGA_poi - 1
                Return ns
            ElseIf GPGGA_poi = 0 Then
                GPGGA_poi = -1
                Return GPGGA_Sentence(0)
            Else
                Return ""
            End If

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Same dequeue, for the GPGSA queue.
    ''' </summary>
    Public Function Next_Sentence_GPGSA() As String
        Try
            If GPGSA_poi > 0 Then
                Dim ns As String = GPGSA_Sentence(0)
                For i = 0 To GPGSA_poi - 1
                    GPGSA_Sentence(i) = GPGSA_Sentence(i + 1)
                Next
                GPGSA_poi = GPGSA_poi - 1
                Return ns
            ElseIf GPGSA_poi = 0 Then
                GPGSA_poi = -1
                Return GPGSA_Sentence(0)
            Else
                Return ""
            End If

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Same dequeue, for the GPVTG queue.
    ''' </summary>
    Public Function Next_Sentence_GPVTG() As String
        Try
            If GPVTG_poi > 0 Then
                Dim ns As String = GPVTG_Sentence(0)
                For i = 0 To GPVTG_poi - 1
                    GPVTG_Sentence(i) = GPVTG_Sentence(i + 1)
                Next
                GPVTG_poi = GPVTG_poi - 1
                Return ns
            ElseIf GPVTG_poi = 0 Then
                GPVTG_poi = -1
                Return GPVTG_Sentence(0)
            Else
                Return ""
            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Each sentence type is scanned over the whole joined text separately, so sentences are queued
    ''' grouped by type, not in arrival order across types.
    ''' </summary>
    Private Sub objParser_SentenceReceived(ByVal objSentence As NmeaSentence) Handles objParser.SentenceReceived

        ' Text is only split up when not replaying from a file. Otherwise it is dropped here, but
        ' the sentence object is still disposed at the end.
        If NMEA_active = False Or nmea_replay_filename = "" Then

            ' Upper-casing lets the tag searches below match lower-case input as well.
            Dim sSerial As String = From_Last_Sentence + objSentence.Sentence.ToUpper()
            Dim ss As String
            Dim tt As String = ""


            If sSerial.Length > 0 Then
                If sSerial.IndexOf("GPRMC") > -1 Then
                    tt = sSerial
                    ' Each pass removes at least the tag itself, so tt shrinks and the loop ends.
                    ' Text under ten characters is not scanned.
                    Do While tt.Length >= 10 And tt.IndexOf("GPRMC") > -1
                        ss = tt.Substring(tt.IndexOf("GPRMC"))
                        ' The piece runs from the tag up to the next "$", which starts the
                        ' following sentence, so the sentence's own "$" is not included. The test
                        ' is > 0 because position 0 holds the tag.
                        If ss.IndexOf("$") > 0 Then
                            ss = ss.Substring(0, ss.IndexOf("$"))
                        Else
                            ss = ss
                        End If
                        ' A piece without "*" is treated as incomplete and is not queued. Its text
                        ' is carried over through From_Last_Sentence when it is the last one.
                        If ss.IndexOf("*") > -1 Then
                            Add_Sentence_GPRMC(ss)
                        End If
                        ' Example: tt "$GPRMC,A*1F$GPGGA,B*2E" gives ss "GPRMC,A*1F" at index 1,
                        ' so 1 + 10 characters are removed and tt becomes "$GPGGA,B*2E", with no
                        ' GPRMC left.
                        tt = tt.Remove(0, tt.IndexOf("GPRMC") + ss.Length)
                    Loop
                End If

                ' Same scan for GPGGA, and below for GPGSA, GPGSV and GPVTG.
                If sSerial.IndexOf("GPGGA") > -1 Then
                    tt = sSerial
                    Do While tt.Length >= 10 And tt.IndexOf("GPGGA") > -1
                        ss = tt.Substring(tt.IndexOf("GPGGA"))
                        If ss.IndexOf("$") > 0 Then
                            ss = ss.Substring(0, ss.IndexOf("$"))
                        Else
                            ss = ss
                        End If
                        If ss.IndexOf("*") > -1 Then
                            Add_Sentence_GPGGA(ss)
                        End If
                        tt = tt.Remove(0, tt.IndexOf("GPGGA") + ss.Length)
                    Loop
                End If
                If sSerial.IndexOf("GPGSA") > -1 Then
                    tt = sSerial
                    Do While tt.Length >= 10 And tt.IndexOf("GPGSA") > -1
                        ss = tt.Substring(tt.IndexOf("GPGSA"))
                        If ss.IndexOf("$") > 0 Then
                            ss = ss.Substring(0, ss.IndexOf("$"))
                        Else
                            ss = ss
                        End If
                        If ss.IndexOf("*") > -1 Then
                            Add_Sentence_GPGSA(ss)
                        End If
                        tt = tt.Remove(0, tt.IndexOf("GPGSA") + ss.Length)
                    Loop
                End If
                If sSerial.IndexOf("GPGSV") > -1 Then
                    tt = sSerial
                    Do While tt.Length >= 10 And tt.IndexOf("GPGSV") > -1
                        ss = tt.Substring(tt.IndexOf("GPGSV"))
                        If ss.IndexOf("$") > 0 Then
                            ss = ss.Substring(0, ss.IndexOf("$"))
                        Else
                            ss = ss
                        End If
                        If ss.IndexOf("*") > -1 Then
                            Add_Sentence_GPGSV(ss)
                        End If
                        tt = tt.Remove(0, tt.IndexOf("GPGSV") + ss.Length)
                    Loop
                End If
                If sSerial.IndexOf("GPVTG") > -1 Then
                    tt = sSerial
                    Do While tt.Length >= 10 And tt.IndexOf("GPVTG") > -1
                        ss = tt.Substring(tt.IndexOf("GPVTG"))
                        If ss.IndexOf("$") > 0 Then
                            ss = ss.Substring(0, ss.IndexOf("$"))
                        Else
                            ss = ss
                        End If
                        If ss.IndexOf("*") > -1 Then
                            Add_Sentence_GPVTG(ss)
                        End If
                        tt = tt.Remove(0, tt.IndexOf("GPVTG") + ss.Length)
                    Loop
                End If


                If sSerial.LastIndexOf("$") > -1 And sSerial.IndexOf("*", sSerial.LastIndexOf("$") + 1) = -1 Then
                    ' Keeps the text from the last "$" onward for the next chunk, only while it
                    ' has no "*" yet: a sentence with its checksum marker is whole and was taken
                    ' by the scans above.
                    From_Last_Sentence = sSerial.Remove(0, sSerial.LastIndexOf("$"))
                Else
                    ' A chunk whose last sentence has its "*" leaves nothing to carry over.
                    From_Last_Sentence = ""
                End If
            End If
        End If
        ' Disposed in every mode, whether or not its text was used.
        objSentence.Dispose()
    End Sub

End Class
