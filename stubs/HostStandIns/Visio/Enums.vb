' Stand-in for Visio's interop enums: only the members the add-in uses, with Visio's values.
Namespace Global.Microsoft.Office.Interop.Visio

    Public Enum VisMeasurementSystem
        visMSMetric = 1
    End Enum

    Public Enum VisWinTypes
        visDrawing = 1
        visApplication = 9
    End Enum

    ''' <summary>Not in the real interop assembly (there visPageWin sits in VisWinTypes); the add-in names it so.</summary>
    Public Enum VisWinSubtypes
        visPageWin = 128
    End Enum

    Public Enum VisUnitCodes
        visPoints = 50
        visMillimeters = 70
        visAngleUnits = 80
        visNoCast = 252
    End Enum

    Public Enum VisSectionIndices
        visSectionObject = 1
        visSectionCharacter = 3
        visSectionUser = 242
        visSectionProp = 243
    End Enum

    Public Enum VisRowIndices
        visRowTextXForm = 12
    End Enum

    Public Enum VisExistsFlags
        visExistsAnywhere = 0
    End Enum

    Public Enum VisCellIndices
        visCharacterFont = 0
        visCharacterColor = 1
        visCharacterStyle = 2
        visCharacterPos = 4
        visCharacterSize = 7
        visCharacterDblUnderline = 8
        visCharacterStrikethru = 10
        visCharacterDoubleStrikethrough = 13
        visCharacterLetterspace = 16
        visCharacterAsianFont = 51
    End Enum

    Public Enum VisCellVals
        visPosSuper = 1
        visPosSub = 2
    End Enum

    Public Enum VisSelectMode
        visSelModeOnlySub = &H800
    End Enum

    Public Enum VisShapeTypes
        visTypePage = 1
        visTypeGroup = 2
        visTypeShape = 3
    End Enum

    Public Enum VisSelectArgs
        visDeselect = 1
        visSelect = 2
        visSubSelect = 3
        visDeselectAll = 256
    End Enum

    Public Enum VisOpenSaveArgs
        visOpenCopy = 1
        visOpenHidden = 64
    End Enum

    Public Enum VisPasteSpecialCodes
        visPasteEMF = 14
    End Enum

End Namespace
