' Stand-in for Visio's Documents, Document, Pages, Page, Masters, Master, Fonts and Font.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Linq

Namespace Global.Microsoft.Office.Interop.Visio

    Public Class Documents
        Inherits Global.HostStandIns.ItemList(Of Document)
        Private ReadOnly mApp As Application
        Private mDrawings As Integer

        Friend Sub New(app As Application)
            mApp = app
        End Sub

        ''' <summary>
        ''' FileName is ignored here, so a template or stencil name still gives a blank drawing. In
        ''' Visio, the new document is based on the named file.
        ''' </summary>
        Public Function Add(FileName As String) As Document
            Return AddEx(FileName)
        End Function

        ''' <summary>A new drawing with one page; it gets a drawing window unless the application is invisible or Flags has visAddHidden (64).</summary>
        Public Function AddEx(FileName As String, Optional MeasurementSystem As VisMeasurementSystem = 0, Optional Flags As Integer = 0, Optional LangID As Integer = 0) As Document
            ' MeasurementSystem and LangID are ignored here. In Visio, MeasurementSystem sets the
            ' units of the new drawing.
            mDrawings += 1
            Dim d = New Document(mApp, "Drawing" & mDrawings)
            d.Pages.Add()
            AddItem(d)
            If mApp.Visible AndAlso (Flags And 64) = 0 Then mApp.OpenWindow(d)
            Return d
        End Function

        ''' <summary>Opens a stand-in stencil: a bare name from the installation's 1041 folder, a path as it is.</summary>
        Public Function OpenEx(FileName As String, Flags As Short) As Document
            ' Flags is ignored here, so visOpenHidden and visOpenCopy change nothing, as they
            ' would in Visio. The file is read as this stub's own XML, not as a Visio file.
            Dim path = FileName
            If FileName.IndexOfAny(New Char() {"\"c, "/"c}) < 0 Then path = IO.Path.Combine(Global.HostStandIns.StandInInstallation.Folder, "1041", FileName)
            Dim x As XDocument
            Using f = File.OpenRead(path)
                x = XDocument.Load(f)
            End Using
            Dim d = New Document(mApp, IO.Path.GetFileName(path))
            d.Title = If(x.Root.@Title, "")
            For Each m In x.Root.<Master>
                d.Masters.AddItem(New Master(d, m.@Name, If(m.@NameU, m.@Name)))
            Next
            AddItem(d)
            Return d
        End Function
    End Class

    Public Class Document
        Private ReadOnly mApp As Application
        Private ReadOnly mName As String
        Private ReadOnly mPages As Pages
        Private ReadOnly mMasters As New Masters
        Private mFonts As Fonts

        Friend Sub New(app As Application, name As String)
            mApp = app
            mName = name
            mPages = New Pages(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return mApp
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property

        Public Property Title As String = ""

        ''' <summary>
        ''' Saved is a plain flag here, and nothing clears it when the document changes. In Visio,
        ''' edits to the document set it to False.
        ''' </summary>
        Public Property Saved As Boolean

        Public ReadOnly Property Pages As Pages
            Get
                Return mPages
            End Get
        End Property

        Public ReadOnly Property Masters As Masters
            Get
                Return mMasters
            End Get
        End Property

        ''' <summary>The fonts installed on this machine, with IDs from 1.</summary>
        Public ReadOnly Property Fonts As Fonts
            Get
                If mFonts Is Nothing Then mFonts = New Fonts
                Return mFonts
            End Get
        End Property

        ''' <summary>Closes the document's windows and removes it from Documents.</summary>
        Public Sub Close()
            For Each w As Window In mApp.Windows
                If w.Document Is Me Then w.Close()
            Next
            mApp.Documents.RemoveItem(Me)
        End Sub
    End Class

    Public Class Pages
        Inherits Global.HostStandIns.ItemList(Of Page)
        Private ReadOnly mDoc As Document

        Friend Sub New(doc As Document)
            mDoc = doc
        End Sub

        Default Public ReadOnly Property Item(index As Object) As Page
            Get
                ' Only a number works here, because a page name fails in CInt. Visio also accepts
                ' a page name.
                Return mItems(CInt(index) - 1)
            End Get
        End Property

        ''' <summary>Adds a page named Page-n; the document's windows turn to it.</summary>
        Public Function Add() As Page
            Dim n = Count + 1
            While mItems.Exists(Function(p) String.Equals(p.Name, "Page-" & n, StringComparison.OrdinalIgnoreCase))
                n += 1
            End While
            Dim pg = New Page(mDoc, "Page-" & n)
            AddItem(pg)
            For Each w As Window In mDoc.Application.Windows
                If w.Document Is mDoc Then w.Page = pg
            Next
            Return pg
        End Function

        Public Sub GetNames(ByRef NameArray As Array)
            NameArray = mItems.ConvertAll(Function(p) p.Name).ToArray()
        End Sub

    End Class

    Public Class Page
        Private ReadOnly mDoc As Document
        Private mName As String
        Private ReadOnly mShapes As New Shapes
        Private ReadOnly mPageSheet As Shape
        Private ReadOnly mNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Private mLastID As Integer

        Friend Sub New(doc As Document, name As String)
            mDoc = doc
            mName = name
            mPageSheet = New Shape(Me, Nothing, VisShapeTypes.visTypePage, Nothing, False)
            mPageSheet.Name = "ThePage"
            mPageSheet.AddCell("PageWidth", "210 mm")
            mPageSheet.AddCell("PageHeight", "297 mm")
            For Each n In New String() {"PageLeftMargin", "PageRightMargin", "PageTopMargin", "PageBottomMargin"}
                mPageSheet.AddCell(n, "0.25")
            Next
        End Sub

        ''' <summary>Refuses a blank name and a name another page of the document has.</summary>
        Public Property Name As String
            Get
                Return mName
            End Get
            Set(value As String)
                If String.IsNullOrWhiteSpace(value) OrElse mDoc.Pages.mItems.Exists(Function(p) p IsNot Me AndAlso String.Equals(p.Name, value, StringComparison.OrdinalIgnoreCase)) Then
                    Throw New COMException("Invalid page name: " & value)
                End If
                mName = value
            End Set
        End Property

        Public Property AutoSize As Boolean = True

        Public ReadOnly Property Shapes As Shapes
            Get
                Return mShapes
            End Get
        End Property

        Public ReadOnly Property PageSheet As Shape
            Get
                Return mPageSheet
            End Get
        End Property

        Public ReadOnly Property Document As Document
            Get
                Return mDoc
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return mDoc.Application
            End Get
        End Property

        ''' <summary>The base name when no shape of the page had it yet, else the base name and a new number.</summary>
        Friend Function UniqueName(baseName As String) As String
            mLastID += 1
            Return If(mNames.Add(baseName), baseName, baseName & "." & mLastID)
        End Function

        Public Function Drop(ObjectToDrop As Object, xPos As Double, yPos As Double) As Shape
            Return Shape.DropInto(Me, Nothing, ObjectToDrop, xPos, yPos)
        End Function

        Public Function DrawRectangle(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Shape
            Return Shape.DrawRectangleInto(Me, Nothing, x1, y1, x2, y2)
        End Function

        ''' <summary>Adds one group, last on the page, holding a shape per copied item (72 points to the inch, y up from the page bottom).</summary>
        Public Sub Paste(Optional Flags As Object = Nothing)
            ' Reads only this stub's clipboard holder, never the system clipboard that Visio
            ' pastes from. Each item becomes a plain rectangle rather than the pasted content
            ' itself.
            Dim clip = Global.HostStandIns.StandInClipboard.Shapes
            If clip Is Nothing AndAlso Global.HostStandIns.StandInClipboard.Text IsNot Nothing Then
                clip = New List(Of Global.HostStandIns.ClipShape) From {New Global.HostStandIns.ClipShape With {.Text = Global.HostStandIns.StandInClipboard.Text, .Width = 72, .Height = 18}}
            End If
            If clip Is Nothing OrElse clip.Count = 0 Then Throw New COMException("The clipboard is empty")
            Dim ph = mPageSheet.Cells("PageHeight").ResultIU
            Dim minX = clip.Min(Function(c) c.Left) / 72, maxX = clip.Max(Function(c) c.Left + c.Width) / 72
            Dim minY = ph - clip.Max(Function(c) c.Top + c.Height) / 72, maxY = ph - clip.Min(Function(c) c.Top) / 72
            Dim g = Shape.NewGroup(Me, Nothing, (minX + maxX) / 2, (minY + maxY) / 2, maxX - minX, maxY - minY)
            For Each c In clip
                Dim s = Shape.DrawRectangleInto(Me, g, c.Left / 72 - minX, ph - (c.Top + c.Height) / 72 - minY, (c.Left + c.Width) / 72 - minX, ph - c.Top / 72 - minY)
                s.Text = c.Text
                s.Cells("Angle").ResultIU = -c.Rotation * Math.PI / 180
                s.Cells("FlipX").ResultIU = If(c.FlipH, 1, 0)
                s.Cells("FlipY").ResultIU = If(c.FlipV, 1, 0)
            Next
        End Sub

        ''' <summary>Pastes as Paste does, whatever the format.</summary>
        Public Sub PasteSpecial(Optional Format As Object = Nothing, Optional Link As Object = Nothing, Optional DisplayAsIcon As Object = Nothing)
            Paste()
        End Sub

        ''' <summary>Removes the page; windows showing it turn to the first remaining page.</summary>
        Public Sub Delete(fRenumberPages As Short)
            ' fRenumberPages is ignored here. In Visio, a nonzero value renumbers the remaining
            ' pages that still have default names.
            mDoc.Pages.RemoveItem(Me)
            For Each w As Window In Application.Windows
                If w.Page Is Me Then w.Page = If(mDoc.Pages.Count > 0, mDoc.Pages(1), Nothing)
            Next
        End Sub
    End Class

    Public Class Masters
        Inherits Global.HostStandIns.ItemList(Of Master)

        ''' <summary>By index or Name; throws for an unknown master.</summary>
        Default Public ReadOnly Property Item(NameUIDOrIndex As Object) As Master
            Get
                ' A string is matched only against Name, with no unique-ID lookup. Visio also
                ' accepts a master's UniqueID here.
                If Not TypeOf NameUIDOrIndex Is String Then Return mItems(CInt(NameUIDOrIndex) - 1)
                Dim m = mItems.Find(Function(x) String.Equals(x.Name, CStr(NameUIDOrIndex), StringComparison.OrdinalIgnoreCase))
                If m Is Nothing Then Throw New COMException("Object name not found: " & CStr(NameUIDOrIndex))
                Return m
            End Get
        End Property

        ''' <summary>By universal name; throws for an unknown master.</summary>
        Public ReadOnly Property ItemU(NameUIDOrIndex As Object) As Master
            Get
                If Not TypeOf NameUIDOrIndex Is String Then Return mItems(CInt(NameUIDOrIndex) - 1)
                Dim m = mItems.Find(Function(x) String.Equals(x.NameU, CStr(NameUIDOrIndex), StringComparison.OrdinalIgnoreCase))
                If m Is Nothing Then Throw New COMException("Object name not found: " & CStr(NameUIDOrIndex))
                Return m
            End Get
        End Property

        Public Sub GetNames(ByRef localeSpecificNameArray As Array)
            localeSpecificNameArray = mItems.ConvertAll(Function(m) m.Name).ToArray()
        End Sub

        Public Sub GetNamesU(ByRef localeIndependentNameArray As Array)
            localeIndependentNameArray = mItems.ConvertAll(Function(m) m.NameU).ToArray()
        End Sub
    End Class

    Public Class Master
        Private ReadOnly mDoc As Document
        Private ReadOnly mName As String
        Private ReadOnly mNameU As String

        Friend Sub New(doc As Document, name As String, nameU As String)
            mDoc = doc
            mName = name
            mNameU = nameU
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property

        Public ReadOnly Property NameU As String
            Get
                Return mNameU
            End Get
        End Property

        ''' <summary>Connectors and lines are 1-D: masters of a connector stencil, or named like a connector.</summary>
        Friend ReadOnly Property OneD As Boolean
            Get
                Return mDoc.Title.IndexOf("Connector", StringComparison.OrdinalIgnoreCase) >= 0 OrElse mNameU.IndexOf("connector", StringComparison.OrdinalIgnoreCase) >= 0
            End Get
        End Property
    End Class

    Public Class Fonts
        Inherits Global.HostStandIns.ItemList(Of Font)

        Friend Sub New()
            Using installed = New System.Drawing.Text.InstalledFontCollection()
                For Each f In installed.Families
                    AddItem(New Font(f.Name, CShort(Count + 1)))
                Next
            End Using
        End Sub

        ''' <summary>By index or name; throws for a font that is not installed.</summary>
        Default Public ReadOnly Property Item(NameOrIndex As Object) As Font
            Get
                If Not TypeOf NameOrIndex Is String Then Return mItems(CInt(NameOrIndex) - 1)
                Dim f = mItems.Find(Function(x) String.Equals(x.Name, CStr(NameOrIndex), StringComparison.OrdinalIgnoreCase))
                If f Is Nothing Then Throw New COMException("Font not found: " & CStr(NameOrIndex))
                Return f
            End Get
        End Property
    End Class

    Public Class Font
        Private ReadOnly mName As String
        Private ReadOnly mID As Short

        Friend Sub New(name As String, id As Short)
            mName = name
            mID = id
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property

        Public ReadOnly Property ID As Short
            Get
                Return mID
            End Get
        End Property
    End Class

End Namespace
