''' <summary>
''' Shared fields: the diary folder, per-exercise file paths and notes, and the altitude statistics
''' that subHrmSearch fills for chgAltitude.
''' </summary>
Module Module1
    Public strPath As String
    Public strFile(1000, 2) As String '0:hrmファイルのパス 1:gpxパス 2:ノート
    Public strNote As String

    Public altitudePeak As Integer
    Public altitudeCount As Long
    Public altitudeCountPeak As Long
    Public altitudeTheta As Double
    Public altitudeStart As Integer
    Public altitudeEnd As Integer
End Module
