' Stand-in: the Word application that the add-in drives late-bound through CreateObject("Word.Application"):
' Application, Documents, the document window with its view and pane, and 1-based collections.
Imports System.Runtime.InteropServices
Imports HostStandIns.OfficeModel

Namespace Word

    <ProgId("Word.Application")>
    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Version As String = "14.0"
        Public ReadOnly Property Documents As Documents
        ''' <summary>The shapes selected last in any document.</summary>
        Public ReadOnly Property Selection As New ShapeSelection
        ''' <summary>No global templates are loaded.</summary>
        Public ReadOnly Property Templates As Object() = {}

        Public Sub New()
            Documents = New Documents(Me)
        End Sub

        Public Sub Quit()
            Documents.mItems.Clear()
        End Sub
    End Class

    Public Class Documents
        Inherits Global.HostStandIns.ItemList(Of Document)
        Private ReadOnly mApp As Application

        Friend Sub New(app As Application)
            mApp = app
        End Sub

        ''' <summary>A new blank document.</summary>
        Public Function Add() As Document
            Dim doc As New Document(mApp, Me)
            AddItem(doc)
            Return doc
        End Function

        ''' <summary>The document of the .docx named by FileName, with its pages and shapes.</summary>
        Public Function Open(FileName As Object) As Document
            Dim doc As New Document(mApp, Me)
            doc.Load(CStr(FileName))
            AddItem(doc)
            Return doc
        End Function
    End Class

    Public Class Window
        Private ReadOnly mApp As Application
        Public ReadOnly Property View As New View
        Public ReadOnly Property Panes As Items(Of Pane)

        Friend Sub New(app As Application, doc As Document)
            mApp = app
            Panes = New Items(Of Pane)({New Pane(doc)})
        End Sub

        Public ReadOnly Property Selection As ShapeSelection
            Get
                Return mApp.Selection
            End Get
        End Property
    End Class

    Public Class View
        Public Property Type As Integer = 3
        Public Property DisplayPageBoundaries As Boolean
    End Class

    Public Class Pane
        Private ReadOnly mDoc As Document

        Friend Sub New(doc As Document)
            mDoc = doc
        End Sub

        ''' <summary>The document's pages as they stand now.</summary>
        Public ReadOnly Property Pages As Items(Of Page)
            Get
                Return New Items(Of Page)(Enumerable.Range(1, mDoc.PageCount).Select(Function(n) New Page(mDoc, n)))
            End Get
        End Property
    End Class

    ''' <summary>A fixed 1-based collection.</summary>
    Public Class Items(Of T)
        Inherits Global.HostStandIns.ItemList(Of T)

        Friend Sub New(items As IEnumerable(Of T))
            mItems.AddRange(items)
        End Sub

        Default Public ReadOnly Property Item(Index As Integer) As T
            Get
                Return mItems(Index - 1)
            End Get
        End Property
    End Class

End Namespace
