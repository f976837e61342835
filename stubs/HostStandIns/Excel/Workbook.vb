' Stand-in: an Excel workbook read from an .xlsx file with DocumentFormat.OpenXml, with its worksheets,
' windows and colour palette.
Imports System.Runtime.InteropServices
Imports DocumentFormat.OpenXml.Packaging
Imports HostStandIns.OfficeModel
Imports X = DocumentFormat.OpenXml.Spreadsheet

Namespace Excel

    Public Class Workbook
        Private ReadOnly mApp As Application
        Private ReadOnly mBooks As Workbooks
        Public ReadOnly Property Sheets As New Sheets
        Public ReadOnly Property Windows As New Windows

        Friend Sub New(app As Application, books As Workbooks)
            mApp = app
            mBooks = books
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property

        ''' <summary>Excel's default 56-colour palette as RGB values, at indexes 1..56.</summary>
        Public ReadOnly Property Colors As Object()
            Get
                ' A fixed default palette: the workbook file's own palette is never read, unlike
                ' Excel's Workbook.Colors, which reports the workbook's palette.
                Return ("000000 000000 FFFFFF FF0000 00FF00 0000FF FFFF00 FF00FF 00FFFF 800000 008000 000080 808000 " &
                    "800080 008080 C0C0C0 808080 9999FF 993366 FFFFCC CCFFFF 660066 FF8080 0066CC CCCCFF 000080 FF00FF " &
                    "FFFF00 00FFFF 800080 800000 008080 0000FF 00CCFF CCFFFF CCFFCC FFFF99 99CCFF FF99CC CC99FF FFCC99 " &
                    "3366FF 33CCCC 99CC00 FFCC00 FF9900 FF6600 666699 969696 003366 339966 003300 333300 993300 993366 " &
                    "333399 333333").Split(" "c).Select(Function(h) CObj(FromHex(h))).ToArray()
            End Get
        End Property

        ''' <summary>Closes without saving; the workbook leaves Workbooks.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            mBooks.RemoveItem(Me)
        End Sub

        Friend Sub Load(path As String)
            Using doc = SpreadsheetDocument.Open(path, False)
                Dim book = doc.WorkbookPart
                Dim reader As New DrawingReader(book.ThemePart?.Theme)
                Dim strings = If(book.SharedStringTablePart?.SharedStringTable.Elements(Of X.SharedStringItem)().Select(Function(i) i.InnerText).ToList(), New List(Of String))
                For Each entry In book.Workbook.Sheets.Elements(Of X.Sheet)()
                    Dim part = TryCast(book.GetPartById(entry.Id.Value), WorksheetPart)
                    ' Chart sheets are skipped, so Sheets holds only worksheets, while Excel's
                    ' Sheets counts chart sheets too.
                    If part Is Nothing Then Continue For
                    Dim sheet As New Worksheet(mApp, entry.Name.Value)
                    sheet.Load(part, reader, strings)
                    Sheets.AddItem(sheet)
                Next
            End Using
        End Sub
    End Class

    ''' <summary>The workbook's worksheets, by 1-based index or by name.</summary>
    Public Class Sheets
        Inherits Global.HostStandIns.ItemList(Of Worksheet)

        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                ' A number out of range throws ArgumentOutOfRangeException here, not the
                ' COMException that Excel raises.
                If Not TypeOf Index Is String Then Return mItems(CInt(Index) - 1)
                Dim found = mItems.FirstOrDefault(Function(s) String.Equals(s.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                If found Is Nothing Then Throw New COMException("Subscript out of range")
                Return found
            End Get
        End Property
    End Class

    Public Class Windows
        Inherits Global.HostStandIns.ItemList(Of Window)

        Friend Sub New()
            AddItem(New Window)
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Window
            Get
                Return mItems(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Public Class Window
        Public Property Zoom As Object = 100
    End Class

End Namespace
