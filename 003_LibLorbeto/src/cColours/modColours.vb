Namespace cColours

    ''' <summary>
    ''' Colour helpers. Amounts are added to or taken from each of red, green and blue, clamped to
    ''' 0 to 255; alpha is kept.
    ''' </summary>
    Public Module modColours

        Public Grey40 As Color = Color.FromArgb(102, 102, 102)
        Public Grey50 As Color = Color.FromArgb(127, 127, 127)

        Public Function Lighten(Colour As Color, Amount As Integer) As Color
            Return Color.FromArgb(Colour.A, Clamp(Colour.R + Amount), Clamp(Colour.G + Amount), Clamp(Colour.B + Amount))
        End Function

        Public Function Darken(Colour As Color, Amount As Integer) As Color
            Return Lighten(Colour, -Amount)
        End Function

        ''' <summary>
        ''' Darkens a light colour and lightens a dark one, so the result stands apart from it.
        ''' </summary>
        Public Function DimOrBrighten(Colour As Color, Amount As Integer) As Color
            If Colour.GetBrightness() > 0.5 Then Return Darken(Colour, Amount)
            Return Lighten(Colour, Amount)
        End Function

        Private Function Clamp(Value As Integer) As Integer
            Return Math.Max(0, Math.Min(255, Value))
        End Function

    End Module

End Namespace
