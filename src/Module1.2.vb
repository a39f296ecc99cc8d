Module Module1

    Public strPath As String
    ''' <summary>
    ''' Upper bounds are inclusive, so this holds 101 rows of three fields.
    ''' </summary>
    Public strFile(100, 2) As String
    Public strNote As String

    Public altitudeStart As Integer
    Public altitudeEnd As Integer
    Public altitudePeek As Integer

    Public altitudeCount As Long
    Public altitudeCountPeek As Long

    Public altitudeTheta As Double
End Module
