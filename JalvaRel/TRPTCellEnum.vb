' Defines the Short-backed codes that select what a report cell draws and how it is aligned.
Option Strict Off
Option Explicit On 
Public Class TRPTCellEnum
    Public Enum CellType As Short
        Text = 0
        Image
        Line
        Box
        Ellipse
        TextWithBox
    End Enum

    Public Enum CellJustify As Short
        Left = 0	'default value of 0
        Right
        Center
        RowLeft
        RowCenter
        RowRight
    End Enum
End Class
