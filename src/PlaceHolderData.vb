''' <summary>
''' A PowerPoint placeholder's kind and what it contains.
''' </summary>
Public Class PlaceHolderData
    ''' <summary>
    ''' Numbers follow PowerPoint's placeholder kinds, from title (1) to picture (18), with -2 for a
    ''' mixed value.
    ''' </summary>
    Public Enum PpPlaceholderType
        ppPlaceholderMixed = -2
        ppPlaceholderTitle = 1
        ppPlaceholderBody = 2
        ppPlaceholderCenterTitle = 3
        ppPlaceholderSubtitle = 4
        ppPlaceholderVerticalTitle = 5
        ppPlaceholderVerticalBody = 6
        ppPlaceholderObject = 7
        ppPlaceholderChart = 8
        ppPlaceholderBitmap = 9
        ppPlaceholderMediaClip = 10
        ppPlaceholderOrgChart = 11
        ppPlaceholderTable = 12
        ppPlaceholderSlideNumber = 13
        ppPlaceholderHeader = 14
        ppPlaceholderFooter = 15
        ppPlaceholderDate = 16
        ppPlaceholderVerticalObject = 17
        ppPlaceholderPicture = 18
    End Enum

    Public Property Type As PpPlaceholderType
    ''' <summary>
    ''' The kind of shape the placeholder holds, in AutoShapeData's shape type numbers; HasDiagram
    ''' marks a diagram inside it.
    ''' </summary>
    Public Property ContainedType As AutoShapeData.MsoShapeType
    Public Property HasDiagram As Boolean
End Class
