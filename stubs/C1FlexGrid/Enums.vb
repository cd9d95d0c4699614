' Stand-in for the ComponentOne FlexGrid enumerations, written for this project's use: the values
' src/ uses, and the defaults the stand-in grid needs.

Namespace C1.Win.C1FlexGrid.Util.BaseControls

    ''' <summary>The frame around the whole grid.</summary>
    Public Enum BorderStyleEnum
        None
        FixedSingle
        Fixed3D
        Light3D
    End Enum

End Namespace

Namespace C1.Win.C1FlexGrid

    ''' <summary>The lines drawn between cells.</summary>
    Public Enum BorderStyleEnum
        None
        Flat
    End Enum

    Public Enum KeyActionEnum
        None
        MoveDown
        MoveAcross
    End Enum

    Public Enum AllowMergingEnum
        None
        Free
    End Enum

    Public Enum AllowDraggingEnum
        None
        Columns
        Rows
        Both
    End Enum

    Public Enum SelectionModeEnum
        [Default]
        Cell
    End Enum

    Public Enum HighLightEnum
        Never
        Always
        WithFocus
    End Enum

    ''' <summary>
    ''' Where text sits in a cell: horizontal part (Left, Center, Right, General = numbers right,
    ''' other text left) times vertical part (Top, Center, Bottom).
    ''' </summary>
    Public Enum TextAlignEnum
        LeftTop
        LeftCenter
        LeftBottom
        CenterTop
        CenterCenter
        CenterBottom
        RightTop
        RightCenter
        RightBottom
        GeneralTop
        GeneralCenter
        GeneralBottom
    End Enum

    ''' <summary>Where a cell's image sits, in the same order as TextAlignEnum.</summary>
    Public Enum ImageAlignEnum
        LeftTop
        LeftCenter
        LeftBottom
        CenterTop
        CenterCenter
        CenterBottom
        RightTop
        RightCenter
        RightBottom
    End Enum

End Namespace
