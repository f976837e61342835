Imports Visio = Microsoft.Office.Interop.Visio

''' <summary>
''' Conversion context shared by AutoShapeConverter, the file editors and AutoShapeData: the target
''' page, the mode, the shape map, the opened stencils and what the editors measured.
''' </summary>
Public Class InfoForConvert
    ''' <summary>
    ''' Saved by name in the preferences file, so the member names must stay.
    ''' </summary>
    Public Enum eConvertMode
        ToShape = 0
        ToImage
        ToImage2
        AllCopy
        CopyPicture
        CopyCallout
        NoConvert
    End Enum

    ''' <summary>
    ''' Page setup in inches; the field names are those of the page sheet cells.
    ''' </summary>
    Public Structure PageInfoStruct
        Public PageHeight As Double
        Public PageLeftMargin As Double
        Public PageTopMargin As Double
    End Structure

    Public Sub New(ByVal page As Visio.Page)
        Me.Page = page
    End Sub

    ''' <summary>
    ''' Where Paste puts the clipboard. The editors swap in a page of TempVisDoc while they
    ''' measure, and put the conversion page back afterwards.
    ''' </summary>
    Public Property Page As Visio.Page
    Public Property ConvertMode As eConvertMode
    Public Property ShapeMap As ShapeMap
    ''' <summary>
    ''' Stencil documents opened so far, keyed by stencil file name.
    ''' </summary>
    Public Property Stencils As Hashtable
    Public Property FileKind As ConvertRange.eFileKind
    Public Property TempVisDoc As Visio.Document
    Public Property FileEditor As IFileEditor
    Public Property SelectCount As Integer
    Public Property ErrAllSelect As Boolean
    ''' <summary>
    ''' Left and top of the selection copied in AllCopy mode, in source points.
    ''' </summary>
    Public Property Left As Double
    Public Property Top As Double
    ''' <summary>
    ''' Pasted size of a 72 point shape in inches, as measured by CalcShapeSizeRatio.
    ''' </summary>
    Public Property WidthRatio As Double
    Public Property HeightRatio As Double
    Public Property PageInfo As PageInfoStruct

    ''' <summary>
    ''' Reads the page height and margins of Page, after its page setup has been applied.
    ''' </summary>
    Public Sub SetPageInfo()
        Dim sheet As Visio.Shape = Me.Page.PageSheet
        Dim info As PageInfoStruct
        info.PageHeight = sheet.Cells("PageHeight").ResultIU
        info.PageLeftMargin = sheet.Cells("PageLeftMargin").ResultIU
        info.PageTopMargin = sheet.Cells("PageTopMargin").ResultIU
        Me.PageInfo = info
    End Sub

    ''' <summary>
    ''' Pastes the clipboard into Page; callers take the new shape from the end of Page.Shapes.
    ''' </summary>
    Public Sub Paste()
        Me.Page.Paste()
    End Sub

    ''' <summary>
    ''' Like Paste, but as an enhanced metafile, so that a Word canvas, diagram or callout group
    ''' arrives as one picture.
    ''' </summary>
    Public Sub PasteSpecial()
        Me.Page.PasteSpecial(Visio.VisPasteSpecialCodes.visPasteEMF)
    End Sub

    ''' <summary>
    ''' Scales the block pasted last back to its source size and puts its top-left corner where the
    ''' copied selection's was.
    ''' </summary>
    Public Sub SetTransform()
        Dim shape As Visio.Shape = Me.Page.Shapes(Me.Page.Shapes.Count)
        Dim width As Double = shape.Cells("Width").ResultIU / Me.WidthRatio
        Dim height As Double = shape.Cells("Height").ResultIU / Me.HeightRatio
        shape.Cells("Width").ResultIUForce = width
        shape.Cells("Height").ResultIUForce = height
        Dim x As Double = Me.Left / 72 + Me.PageInfo.PageLeftMargin
        Dim y As Double = Me.PageInfo.PageHeight - Me.PageInfo.PageTopMargin - Me.Top / 72
        shape.SetCenter(x + shape.Cells("LocPinX").ResultIU, y - height + shape.Cells("LocPinY").ResultIU)
    End Sub
End Class
