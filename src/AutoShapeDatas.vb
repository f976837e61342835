''' <summary>
''' List of AutoShapeData in source order; group members sit in each item's GroupItems.
''' </summary>
Public Class AutoShapeDatas
    Inherits CollectionBase

    Public Default Property Item(ByVal index As Integer) As AutoShapeData
        Get
            Return CType(MyBase.List(index), AutoShapeData)
        End Get
        Set(ByVal value As AutoShapeData)
            MyBase.List(index) = value
        End Set
    End Property

    Public Function Add(ByVal value As AutoShapeData) As Integer
        Return MyBase.List.Add(value)
    End Function

    ''' <summary>
    ''' A clipboard backup owned by this list, if an editor gives it one; DisposeClipboardControl
    ''' releases it.
    ''' </summary>
    Public Property ClipboardControl As ClipboardControl

    ''' <summary>
    ''' The first item of this list (not of its groups) with the name, or Nothing.
    ''' </summary>
    Public Function ItemFromName(ByVal name As String) As AutoShapeData
        For Each data As AutoShapeData In Me
            If data.Name = name Then Return data
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A new flat list of these items and, after each group, all its members, at any depth.
    ''' </summary>
    Public Function GetAllDatas() As AutoShapeDatas
        Dim all As New AutoShapeDatas
        addAll(all, Me)
        Return all
    End Function

    Private Shared Sub addAll(ByVal all As AutoShapeDatas, ByVal datas As AutoShapeDatas)
        For Each data As AutoShapeData In datas
            all.Add(data)
            If data.GroupItems IsNot Nothing Then addAll(all, data.GroupItems)
        Next
    End Sub

    ''' <summary>
    ''' Disposes the clipboard backups of this list and of every group below it.
    ''' </summary>
    Public Sub DisposeClipboardControl()
        If Me.ClipboardControl IsNot Nothing Then
            Me.ClipboardControl.Dispose()
            Me.ClipboardControl = Nothing
        End If
        For Each data As AutoShapeData In Me
            If data.GroupItems IsNot Nothing Then data.GroupItems.DisposeClipboardControl()
        Next
    End Sub
End Class
