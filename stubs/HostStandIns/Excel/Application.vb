' Stand-in: the Excel application that the add-in drives late-bound through CreateObject("Excel.Application"):
' Application, Workbooks, the Selection and its Characters. Workbooks open real .xlsx files.
Imports System.Runtime.InteropServices
Imports HostStandIns.OfficeModel

Namespace Excel

    <ProgId("Excel.Application")>
    Public Class Application
        Public ReadOnly Property Workbooks As Workbooks
        Public ReadOnly Property Version As String = "14.0"
        ''' <summary>The shapes selected last on any sheet.</summary>
        Public ReadOnly Property Selection As New Selection

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        Public Sub Quit()
            Workbooks.mItems.Clear()
        End Sub
    End Class

    Public Class Workbooks
        Inherits Global.HostStandIns.ItemList(Of Workbook)
        Private ReadOnly mApp As Application

        Friend Sub New(app As Application)
            mApp = app
        End Sub

        ''' <summary>A new workbook holding one empty sheet, Sheet1.</summary>
        Public Function Add() As Workbook
            Dim book As New Workbook(mApp, Me)
            book.Sheets.AddItem(New Worksheet(mApp, "Sheet1"))
            AddItem(book)
            Return book
        End Function

        ''' <summary>Reads an .xlsx file; anything else (an .xls, a damaged file) throws.</summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing) As Workbook
            Dim book As New Workbook(mApp, Me)
            book.Load(Filename)
            AddItem(book)
            Return book
        End Function
    End Class

    Public Class Selection : Inherits ShapeSelection
        ''' <summary>Characters of the one selected shape's text; Start is 1-based, Length defaults to the rest.</summary>
        Public Function Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
            If Items.Count <> 1 Then Throw New COMException("Characters needs exactly one selected shape.")
            Dim text = Items(0).Text.Text
            Dim from = Math.Min(Math.Max(If(Start Is Nothing, 1, CInt(Start)) - 1, 0), text.Length)
            Dim count = If(Length Is Nothing, text.Length - from, Math.Min(CInt(Length), text.Length - from))
            Return New Characters(text.Substring(from, count))
        End Function
    End Class

    Public Class Characters
        Public ReadOnly Property Text As String

        Friend Sub New(text As String)
            Me.Text = text
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Text.Length
            End Get
        End Property
    End Class

End Namespace
