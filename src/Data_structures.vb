Option Strict Off
Option Explicit On

''' <summary>
''' One entry of M_positions (own waypoints) and G_positions (geocaches). Altitude is in metres and
''' rec_date in seconds since 1970 (Date_to_TS).
''' </summary>
Public Structure Position_data
    Public lat As Double
    Public lon As Double
    Public alt As Double
    Public name As String
    Public desc As String
    Public type As String
    Public rec_date As Long
End Structure

''' <summary>One entry of P_positions. Speed in km/h, heading in degrees.</summary>
Public Structure Partner_data
    Public lat As Double
    Public lon As Double
    Public alt As Double
    Public name As String
    Public speed As Double
    Public heading As Double
End Structure

''' <summary>One entry of T_positions, written to .trk files as lat;lon;alt;speed;rec_date.</summary>
Public Structure Track_data
    Public lat As Double
    Public lon As Double
    Public alt As Double
    Public speed As Double
    Public rec_date As Long
End Structure

''' <summary>One entry of R_positions.</summary>
Public Structure Route_data
    Public lat As Double
    Public lon As Double
    Public alt As Double
    Public speed As Double
    Public name As String
    Public desc As String
    Public type As String
    Public rec_date As Long
End Structure
