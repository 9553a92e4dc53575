' Shared colors for grid controls, plus a cell alignment enum whose extra members are aliases of
' its base values.
Namespace CustomControls

Public Module modGridGlobals

    ''' <summary>
    ''' These colors are mutable module fields, so a change is seen by every reader.
    ''' </summary>
    Public clr_GridBG As Color = Color.Black
    Public clr_GridFG As Color = Color.White
    Public clr_DefaultHeaderFG As Color = Color.LightSlateGray
    Public clr_DefaultHeaderBG As Color = Color.FromArgb(30, 30, 30)
    Public clr_GridHightlightBG As Color = Color.FromArgb(64, 64, 64)

    Public Enum CellAlignment
        None = 0
        Left = 1
        Right = 2
        Center = 3
        ' yGrid's names for the same alignments.
        hCentre = Center
        MiddleCentre = Center
        MiddleLeft = Left
        MiddleRight = Right
    End Enum

End Module

End Namespace
