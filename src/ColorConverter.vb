''' <summary>
''' Converts between RGB and HSV with every HSV component on a 0–255 scale. Hue runs around the
''' colour wheel like the stops of ColorTrackBar: 0 red, about 43 yellow, 85 green, 128 cyan, 170
''' blue and 213 magenta; Value 255 is full brightness and Saturation 0 a grey.
''' </summary>
Public Class ColorConverter

    Public Class RGB
        Public Red As Integer
        Public Green As Integer
        Public Blue As Integer

        Public Sub New(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer)
            Me.Red = R
            Me.Green = G
            Me.Blue = B
        End Sub
    End Class

    Public Class HSV
        Public Hue As Integer
        Public Saturation As Integer
        Public Value As Integer
    End Class

    ''' <summary>
    ''' For example (255, 0, 0) gives (0, 255, 255) and (0, 0, 128) gives (170, 255, 128).
    ''' </summary>
    Public Shared Function RGBtoHSV(ByVal Source As RGB) As HSV
        Dim Max As Integer = Math.Max(Source.Red, Math.Max(Source.Green, Source.Blue))
        Dim Min As Integer = Math.Min(Source.Red, Math.Min(Source.Green, Source.Blue))
        Dim Delta As Integer = Max - Min
        Dim Result As New HSV
        Dim Degrees As Double = 0

        Result.Value = Max
        If Max > 0 Then
            Result.Saturation = CInt(Math.Round(255.0 * Delta / Max))
        End If

        ' The hue is found in degrees on the sector of the largest channel, then scaled to 0–255.
        If Delta > 0 Then
            If Max = Source.Red Then
                Degrees = 60.0 * (Source.Green - Source.Blue) / Delta
            ElseIf Max = Source.Green Then
                Degrees = 60.0 * (2.0 + (Source.Blue - Source.Red) / Delta)
            Else
                Degrees = 60.0 * (4.0 + (Source.Red - Source.Green) / Delta)
            End If
            If Degrees < 0 Then Degrees += 360.0
        End If
        Result.Hue = CInt(Math.Round(Degrees * 255.0 / 360.0)) Mod 256

        Return Result
    End Function

    Public Shared Function HSVtoColor(ByVal Source As HSV) As Color
        Dim Value As Double = Source.Value / 255.0
        Dim Chroma As Double = Value * Source.Saturation / 255.0
        ' Sector 0 to 6 of the wheel; hue 255 lands back on red.
        Dim Sector As Double = (Source.Hue * 6.0 / 255.0) Mod 6.0
        Dim Second As Double = Chroma * (1.0 - Math.Abs(Sector Mod 2.0 - 1.0))
        Dim R, G, B As Double

        Select Case Math.Floor(Sector)
            Case 0 : R = Chroma : G = Second
            Case 1 : R = Second : G = Chroma
            Case 2 : G = Chroma : B = Second
            Case 3 : G = Second : B = Chroma
            Case 4 : R = Second : B = Chroma
            Case Else : R = Chroma : B = Second
        End Select

        Dim Base As Double = Value - Chroma
        Return Color.FromArgb(ToByte(R + Base), ToByte(G + Base), ToByte(B + Base))
    End Function

    Private Shared Function ToByte(ByVal Channel As Double) As Integer
        Return Math.Max(0, Math.Min(255, CInt(Math.Round(Channel * 255.0))))
    End Function

End Class
