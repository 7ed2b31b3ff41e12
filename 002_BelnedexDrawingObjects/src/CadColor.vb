' Maps between CAD color index numbers and System.Drawing colors through a shared palette table
' that is built once, on first use. GetColor turns an index into a color, and GetColorIndex finds
' the index of an exact ARGB match. GetNearColorIndex falls back to the closest palette entry by
' channel distance. Each public method triggers the palette load itself if the palette is still
' missing, so no setup call is needed.
Imports System.Drawing

Public Class CadColor

#Region "Constructors"

#End Region

#Region "Fields"

    ''' <summary>
    ''' Filled lazily by LoadColorPalettes, and a color's position in the array is its color index.
    ''' </summary>
    Private Shared _colorPalettes As color() = Nothing

#End Region

#Region "Enumerations"

    'This is the format that you want to have in a color table (Layer, Style, LineType).
    Public Enum ColorIndexes
        ''' <summary>
        ''' GetColor treats every member as a plain array position, so BYBLOCK (0) returns palette
        ''' entry 0 and None returns black.
        ''' </summary>
        None = -1
        BYBLOCK = 0
        BYLAYER = 256
        Red = 1
        Yellow = 2
        Green = 3
        Cyan = 4
        Blue = 5
        Magenta = 6
        BlackOrWhite = 7
    End Enum

#End Region

#Region "Private Shared Methods"

    ''' <summary>
    ''' Each table value is read as 0xBBGGRR: the lowest byte becomes red and the highest becomes
    ''' blue. For 0x123456 the text "123456" gives red 0x56 = 86, green 0x34 = 52 and blue 0x12 =
    ''' 18.
    ''' </summary>
    Private Shared Sub LoadColorPalettes()
        'From ACI 1 (red) to 255
        Dim aciColors() As Integer = New Integer() _
           {
                &H0,
                &HFF,
                &HFFFF,
                &HFF00,
                &HFFFF00,
                &HFF0000,
                &HFF00FF,
                &HFFFFFF,
                &H808080,
                &HC0C0C0,
                &HFF,
                &H7F7FFF,
                &HA5,
                &H5252A5,
                &H7F,
                &H3F3F7F,
                &H4C,
                &H26264C,
                &H26,
                &H131326,
                &H3FFF,
                &H7F9FFF,
                &H29A5,
                &H5267A5,
                &H1F7F,
                &H3F4F7F,
                &H134C,
                &H262F4C,
                &H926,
                &H131726,
                &H7FFF,
                &H7FBFFF,
                &H52A5,
                &H527CA5,
                &H3F7F,
                &H3F5F7F,
                &H264C,
                &H26394C,
                &H1326,
                &H131C26,
                &HBFFF,
                &H7FDFFF,
                &H7CA5,
                &H5291A5,
                &H5F7F,
                &H3F6F7F,
                &H394C,
                &H26424C,
                &H1C26,
                &H132126,
                &HFFFF,
                &H7FFFFF,
                &HA5A5,
                &H52A5A5,
                &H7F7F,
                &H3F7F7F,
                &H4C4C,
                &H264C4C,
                &H2626,
                &H132626,
                &HFFBF,
                &H7FFFDF,
                &HA57C,
                &H52A591,
                &H7F5F,
                &H3F7F6F,
                &H4C39,
                &H264C42,
                &H261C,
                &H132621,
                &HFF7F,
                &H7FFFBF,
                &HA552,
                &H52A57C,
                &H7F3F,
                &H3F7F5F,
                &H4C26,
                &H264C39,
                &H2613,
                &H13261C,
                &HFF3F,
                &H7FFF9F,
                &HA529,
                &H52A567,
                &H7F1F,
                &H3F7F4F,
                &H4C13,
                &H264C2F,
                &H2609,
                &H132617,
                &HFF00,
                &H7FFF7F,
                &HA500,
                &H52A552,
                &H7F00,
                &H3F7F3F,
                &H4C00,
                &H264C26,
                &H2600,
                &H132613,
                &H3FFF00,
                &H9FFF7F,
                &H29A500,
                &H67A552,
                &H1F7F00,
                &H4F7F3F,
                &H134C00,
                &H2F4C26,
                &H92600,
                &H172613,
                &H7FFF00,
                &HBFFF7F,
                &H52A500,
                &H7CA552,
                &H3F7F00,
                &H5F7F3F,
                &H264C00,
                &H394C26,
                &H132600,
                &H1C2613,
                &HBFFF00,
                &HDFFF7F,
                &H7CA500,
                &H91A552,
                &H5F7F00,
                &H6F7F3F,
                &H394C00,
                &H424C26,
                &H1C2600,
                &H212613,
                &HFFFF00,
                &HFFFF7F,
                &HA5A500,
                &HA5A552,
                &H7F7F00,
                &H7F7F3F,
                &H4C4C00,
                &H4C4C26,
                &H262600,
                &H262613,
                &HFFBF00,
                &HFFDF7F,
                &HA57C00,
                &HA59152,
                &H7F5F00,
                &H7F6F3F,
                &H4C3900,
                &H4C4226,
                &H261C00,
                &H262113,
                &HFF7F00,
                &HFFBF7F,
                &HA55200,
                &HA57C52,
                &H7F3F00,
                &H7F5F3F,
                &H4C2600,
                &H4C3926,
                &H261300,
                &H261C13,
                &HFF3F00,
                &HFF9F7F,
                &HA52900,
                &HA56752,
                &H7F1F00,
                &H7F4F3F,
                &H4C1300,
                &H4C2F26,
                &H260900,
                &H261713,
                &HFF0000,
                &HFF7F7F,
                &HA50000,
                &HA55252,
                &H7F0000,
                &H7F3F3F,
                &H4C0000,
                &H4C2626,
                &H260000,
                &H261313,
                &HFF003F,
                &HFF7F9F,
                &HA50029,
                &HA55267,
                &H7F001F,
                &H7F3F4F,
                &H4C0013,
                &H4C262F,
                &H260009,
                &H261317,
                &HFF007F,
                &HFF7FBF,
                &HA50052,
                &HA5527C,
                &H7F003F,
                &H7F3F5F,
                &H4C0026,
                &H4C2639,
                &H260013,
                &H26131C,
                &HFF00BF,
                &HFF7FDF,
                &HA5007C,
                &HA55291,
                &H7F005F,
                &H7F3F6F,
                &H4C0039,
                &H4C2642,
                &H26001C,
                &H261321,
                &HFF00FF,
                &HFF7FFF,
                &HA500A5,
                &HA552A5,
                &H7F007F,
                &H7F3F7F,
                &H4C004C,
                &H4C264C,
                &H260026,
                &H261326,
                &HBF00FF,
                &HDF7FFF,
                &H7C00A5,
                &H9152A5,
                &H5F007F,
                &H6F3F7F,
                &H39004C,
                &H42264C,
                &H1C0026,
                &H211326,
                &H7F00FF,
                &HBF7FFF,
                &H5200A5,
                &H7C52A5,
                &H3F007F,
                &H5F3F7F,
                &H26004C,
                &H39264C,
                &H130026,
                &H1C1326,
                &H3F00FF,
                &H9F7FFF,
                &H2900A5,
                &H6752A5,
                &H1F007F,
                &H4F3F7F,
                &H13004C,
                &H2F264C,
                &H90026,
                &H171326,
                &H333333,
                &H2D2D2D,
                &H5B5B5B,
                &H898989,
                &HB7B7B7,
                &HB3B3B3
                }

        ' One palette slot per table entry, so palette index x is table entry x.
        ReDim _colorPalettes(aciColors.Length - 1)

        Dim hexColor As String
        Dim red, green, blue As Integer
        For x As Integer = 0 To aciColors.Length - 1
            ' Formatting to six hex digits pads short values with leading zeros, so the fixed
            ' Substring positions always pick the right byte; for example, 0xFF becomes "0000FF".
            hexColor = aciColors(x).ToString("X6")
            red = Convert.ToInt32(hexColor.Substring(4, 2), 16)
            green = Convert.ToInt32(hexColor.Substring(2, 2), 16)
            blue = Convert.ToInt32(hexColor.Substring(0, 2), 16)
            ' Alpha is always 255, so every palette color is opaque.
            _colorPalettes(x) = color.FromArgb(255, red, green, blue)
        Next
    End Sub

#End Region

#Region "Public Shared Methods"

    ''' <summary>
    ''' Indexes from 0 to the last palette position return that entry; anything else, such as None
    ''' (-1), returns black.
    ''' </summary>
    Public Shared Function GetColor(ByVal colorIndex As ColorIndexes) As Color
        If _colorPalettes Is Nothing Then LoadColorPalettes()
        Dim aciColor As Color = Color.Empty
        Select Case CInt(colorIndex)
            Case 0 To _colorPalettes.Length - 1
                aciColor = _colorPalettes(colorIndex)
            Case Else
                aciColor = color.Black
        End Select
        Return aciColor
    End Function

    Public Shared Function GetColorIndex(ByVal targetColor As Color) As ColorIndexes
        If _colorPalettes Is Nothing Then LoadColorPalettes()
        Dim result As ColorIndexes = ColorIndexes.None

        ' These three are matched with Color equality, so only the named or empty colors
        ' themselves hit this case. A FromArgb color with the same values goes on to the ARGB
        ' loop.
        Select Case targetColor
            Case color.White, color.Black, Color.Empty
                result = ColorIndexes.BlackOrWhite
            Case Else
                ' Starts at 1, so palette entry 0 is never returned. The first entry with the same
                ' ARGB value wins, and no match leaves None.
                For x As Integer = 1 To _colorPalettes.Length - 1
                    If _colorPalettes(x).ToArgb = targetColor.ToArgb Then
                        result = CType(x, ColorIndexes)
                        Exit For
                    End If
                Next
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Relies on GetColorIndex to load the palette before the loop below reads it.
    ''' </summary>
    Public Shared Function GetNearColorIndex(ByVal targetColor As Color) As ColorIndexes
        '   displays colors near to target from list

        '   5/4/2011 12:55:43 PM:  Improved color algorithms for better match.
        '       The loop used to compare colors and returns the color at the end
        '       of the loop but without a good match.
        'Fix in place, but it was also returning bad if an exact value was found because it
        'did not assign the result until the end of the loop.
        Dim result As ColorIndexes = GetColorIndex(targetColor)
        ' The search runs only when no exact match exists. It starts from BlackOrWhite, but the
        ' first palette entry always replaces that, since any distance is below Integer.MaxValue.
        If result = ColorIndexes.None Then
            result = ColorIndexes.BlackOrWhite
            Dim rnear As Integer = Integer.MaxValue
            Dim rt As Integer = targetColor.R
            Dim gt As Integer = targetColor.G
            Dim bt As Integer = targetColor.B
            For i As Integer = 1 To _colorPalettes.Length - 1
                Dim rp As Integer = _colorPalettes(i).R
                Dim gp As Integer = _colorPalettes(i).G
                Dim bp As Integer = _colorPalettes(i).B
                ' Sum of the absolute channel differences, doubled; the doubling does not change
                ' which entry is nearest. For target (10,20,30) and entry (12,18,30) the distance
                ' is 4+4+0 = 8. Alpha is ignored.
                Dim dist As Integer = (Math.Abs(rt - rp) * 2) + _
                                      (Math.Abs(gt - gp) * 2) + _
                                      (Math.Abs(bt - bp) * 2)
                ' Strict less-than keeps the lowest index when two entries tie.
                If dist < rnear Then
                    result = CType(i, ColorIndexes)
                    rnear = dist
                End If
            Next
        End If
        Return result
    End Function

#End Region

End Class 'CadColor
