Imports System.Runtime.InteropServices

''' <summary>
''' クリップボードをバックアップ/復元するクラス
''' </summary>
Public Class ClipboardControl
    Implements IDisposable


#Region "API"

#Region "Win32windows.h Win32API"
#Region "ClipboardAPI"
    ''' <summary>
    ''' Declare without Auto binds the ANSI entry points, which matters only for the string buffer
    ''' of GetClipboardFormatName.
    ''' </summary>
    Private Declare Function OpenClipboard Lib "user32.dll" (ByVal hWndNewOwner As IntPtr) As Boolean

    Private Declare Function IsClipboardFormatAvailable Lib "user32.dll" (ByVal wFormat As UInteger) As Boolean

    Private Declare Function EnumClipboardFormats Lib "user32.dll" (ByVal wFormat As UInteger) As UInteger

    Private Declare Function GetClipboardData Lib "user32.dll" (ByVal wFormat As UInteger) As IntPtr

    Private Declare Function SetClipboardData Lib "user32.dll" (ByVal wFormat As UInteger, ByVal hData As IntPtr) As IntPtr

    ''' <summary>
    ''' クリップボード パラメータ指定時にはクリップボードのフォーマット名を取得します。
    ''' </summary>
    ''' <param name="wFormat">The wFormat.</param>
    ''' <param name="formatName">Name of the format.</param>
    ''' <param name="nMaxCount">The n max count.</param>
    ''' <returns>The return value.</returns>
    Private Declare Function GetClipboardFormatName Lib "user32.dll" (ByVal wFormat As UInteger, ByVal formatName As System.Text.StringBuilder, ByVal nMaxCount As UInteger) As Boolean

    Private Declare Function EmptyClipboard Lib "user32.dll" () As Boolean

    Private Declare Function CloseClipboard Lib "user32.dll" () As Integer

#End Region

#Region "MemoryManageAPI"

    ''' <summary>
    ''' Global memory calls used to copy clipboard blocks into managed arrays and back again.
    ''' </summary>
    Private Declare Function GlobalLock Lib "kernel32.dll" (ByVal hMem As IntPtr) As IntPtr

    Private Declare Function GlobalUnlock Lib "kernel32.dll" (ByVal hMem As IntPtr) As Boolean

    Private Declare Function GlobalSize Lib "kernel32.dll" (ByVal hMem As IntPtr) As Integer

    Private Declare Function GlobalAlloc Lib "kernel32.dll" (ByVal uFlags As Integer, ByVal dwBytes As Integer) As IntPtr

    Private Declare Function GlobalFree Lib "kernel32.dll" (ByVal hMem As IntPtr) As IntPtr

#End Region

#Region "Other win32API"
    ''' <summary>
    ''' オペレーティング システムによって保持されるスレッドごとの最後のエラー コードを取得します。
    ''' </summary>
    ''' <returns>The return value.</returns>
    Private Declare Function GetLastError Lib "kernel32.dll" () As Integer

    Private Declare Function GlobalFlags Lib "kernel32.dll" (ByVal hMem As IntPtr) As UInteger

#End Region

    'GlobalAllocの引数、uFlags 、MSDocより引用
#Region "GlobalAlloc-uFlags"
    Private Const GMEM_FIXED As Integer = &H0
    Private Const GMEM_MOVEABLE As Integer = &H2
    Private Const GMEM_NOCOMPACT As Integer = &H10
    Private Const GMEM_NODISCARD As Integer = &H20
    Private Const GMEM_ZEROINIT As Integer = &H40
    Private Const GMEM_MODIFY As Integer = &H80
    Private Const GMEM_DISCARDABLE As Integer = &H100
    Private Const GMEM_NOT_BANKED As Integer = &H1000
    Private Const GMEM_SHARE As Integer = &H2000
    Private Const GMEM_DDESHARE As Integer = &H2000
    Private Const GMEM_NOTIFY As Integer = &H4000
    ''' <summary>
    ''' GHND gives moveable, zero-filled memory; RestoreClipboard allocates with it because
    ''' SetClipboardData expects moveable blocks.
    ''' </summary>
    Private Const GHND As Integer = (GMEM_MOVEABLE Or GMEM_ZEROINIT)
#End Region

    ''' <summary>
    ''' Enhanced metafile handles are GDI objects, not global memory, so this format is copied with
    ''' CopyEnhMetaFile instead of GlobalLock.
    ''' </summary>
    Private Const CF_ENHMETAFILE As Integer = 14
#End Region

    ''' <summary>
    ''' A null second argument makes the copy in memory rather than in a file; every handle it
    ''' returns must later be freed with DeleteEnhMetaFile.
    ''' </summary>
    Public Declare Auto Function CopyEnhMetaFile Lib "gdi32.dll" (ByVal hemfSrc As IntPtr, ByVal hNULL As IntPtr) As IntPtr

    Public Declare Function DeleteEnhMetaFile Lib "gdi32.dll" (ByVal hemfSrc As IntPtr) As Boolean

#End Region

#Region "ClipboardData"
    ''' <summary>
    ''' Holds one backed-up clipboard format: either a byte copy of its global memory block or, for
    ''' enhanced metafiles, a private metafile handle that this object owns.
    ''' </summary>
    Private Class ClipboardData
        Implements IDisposable
#Region "Menber variable"
        Private mFormat As UInteger
        ''' <summary>
        ''' Byte count read from GlobalSize; RestoreClipboard allocates and copies exactly this many
        ''' bytes.
        ''' </summary>
        Private mSize As Integer
        Private mBuffer As Byte()

        ''' <summary>
        ''' Nonzero only for CF_ENHMETAFILE entries, and released in Dispose.
        ''' </summary>
        Private mEhnMetaH As IntPtr
#End Region

        Public Property Format() As UInteger
            Get
                Return mFormat
            End Get

            Set(ByVal value As UInteger)
                mFormat = value
            End Set
        End Property

        Public Property Size() As Integer
            Get
                Return mSize
            End Get

            Set(ByVal value As Integer)
                mSize = value
            End Set
        End Property

        Public Property Buffer() As Byte()
            Get
                Return mBuffer
            End Get

            Set(ByVal value As Byte())
                mBuffer = value
            End Set
        End Property

        Public Property EhnMetaH() As IntPtr
            Get
                Return mEhnMetaH
            End Get

            Set(ByVal value As IntPtr)
                mEhnMetaH = value
            End Set
        End Property

#Region " IDisposable Support "
        Private disposedValue As Boolean = False        ' 重複する呼び出しを検出するには
        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If Me.Format = ClipboardControl.CF_ENHMETAFILE And mEhnMetaH <> New IntPtr(0) Then
                        ClipboardControl.DeleteEnhMetaFile(mEhnMetaH)
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub New()

        End Sub

#Region " IDisposable Support "
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub


#End Region

#End Region

    End Class
#End Region

#Region "ClipboardDataCollection"
    ''' <summary>
    ''' Owns its ClipboardData items: Clear disposes each one before dropping it, so metafile copies
    ''' are deleted whenever a new backup starts or the control is disposed.
    ''' </summary>
    Private Class ClipboardDataCollection
        Implements System.Collections.ICollection

        Private _cbDatas As New Collections.ArrayList

        Public Sub Add(ByVal cbData As ClipboardData)
            _cbDatas.Add(cbData)
        End Sub

        ''' <summary>
        ''' The default property lets callers write collection(i); the DirectCast cannot fail,
        ''' because Add accepts only ClipboardData.
        ''' </summary>
        Default Public ReadOnly Property ClipboardDatas(ByVal index As Integer) As ClipboardData
            Get
                Return DirectCast(_cbDatas.Item(index), ClipboardData)
            End Get
        End Property

        Public Sub Clear()
            For Each cbData As ClipboardData In _cbDatas
                cbData.Dispose()
            Next
            _cbDatas.Clear()
        End Sub

#Region "ICollection Members"

        Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
            _cbDatas.CopyTo(array, index)
        End Sub


        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                Return _cbDatas.Count
            End Get
        End Property


        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                Return _cbDatas.IsSynchronized
            End Get
        End Property


        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Return _cbDatas.SyncRoot
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Items come back in insertion order, which is the order the formats were read from the
        ''' clipboard and the order RestoreClipboard sets them.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return _cbDatas.GetEnumerator
        End Function
    End Class
#End Region

#Region "Menber variable"

    ''' <summary>
    ''' Holds the last backup until the next BackupClipboard or Dispose. Restoring copies the stored
    ''' data rather than handing it over, so the same backup can be restored more than once.
    ''' </summary>
    Private mClipboardDatas As New ClipboardDataCollection

#End Region

#Region "Public method"
    ''' <summary>
    ''' クリップボードのバックアップ
    ''' </summary>
    ''' <param name="hWnd">Windowハンドル</param>
    ''' <remarks>クリップボードからデータを取得する。その際に取得できたデータのみバックアップを行う
    ''' </remarks>
    Public Sub BackupClipboard(ByVal hWnd As IntPtr)
        Dim ret As Boolean
        Dim iTryCount As Integer
        Dim lastError As Integer
        Dim memH As IntPtr = New IntPtr(0)
        Dim memP As IntPtr = New IntPtr(0)
        Dim bufSize As Integer
        Dim cbData As ClipboardData = Nothing
        Dim pFormat As UInteger = 0             ' 現在のクリップボード フォーマットは入れ込む用の変数
        bufSize = 0UI
        Try
            ' Makes up to six OpenClipboard attempts (0 To 5) with a 10 ms sleep after each
            ' failure, about 60 ms at worst, since another window may hold the clipboard. If all
            ' fail the method throws, and the Finally still calls CloseClipboard.
            For iTryCount = 0 To 5  '失敗なら５回トライする
                ret = OpenClipboard(hWnd)
                If ret = True Then Exit For '成功
                Threading.Thread.Sleep(10)  'インターバルも設ける
            Next
            If ret <> True Then
                '失敗
                Throw New System.Exception(My.Resources.ClipboardContorl_OpenClipboardFailed)
            End If
            ' 現在のクリップボード フォーマットは取得する
            pFormat = EnumClipboardFormats(0UI)
            lastError = GetLastError()

            ' 前回のデータをクリアする
            mClipboardDatas.Clear()
            ' Passing 0 starts the enumeration and passing the previous format yields the next
            ' one; 0 marks the end or an error, so the loop stops there.
            While pFormat <> 0UI
                Try
                    cbData = Nothing
                    ' The handle still belongs to the clipboard and is valid only while it stays
                    ' open, so the data is copied out before moving to the next format.
                    memH = GetClipboardData(pFormat)    'ハンドル取得
                    If memH <> New IntPtr(0) Then
                        'CF_ENHMETAFILE以外はコピーをとる
                        If pFormat <> CF_ENHMETAFILE Then
                            Try
                                ' The block stays locked only while its size is read and its bytes
                                ' are copied. The Finally unlocks it only if the lock succeeded,
                                ' and a failed lock leaves cbData Nothing, so that format is
                                ' skipped.
                                memP = GlobalLock(memH) 'ロック
                                If memP <> New IntPtr(0) Then
                                    bufSize = GlobalSize(memH)  'サイズ取得
                                    cbData = New ClipboardData
                                    cbData.Format = pFormat
                                    cbData.Size = bufSize
                                    ReDim cbData.Buffer(bufSize)    'バッファーサイズ設定
                                    System.Runtime.InteropServices.Marshal.Copy(memP, cbData.Buffer, 0, bufSize)    'コピー
                                End If
                            Finally
                                If memP <> New IntPtr(0) Then GlobalUnlock(memH)    'ロック解除
                            End Try
                        Else
                            'Graphicsのプロパティの関係上、バッファーサイズの判定ができず、
                            'ここではバッファーサイズには確保のみ行う
                            Try
                                cbData = New ClipboardData
                                cbData.Format = pFormat
                                cbData.Size = bufSize

                                ' A private copy is taken because the clipboard's own metafile is
                                ' destroyed the next time the clipboard is emptied; this copy
                                ' stays valid until the entry is disposed.
                                cbData.EhnMetaH = CopyEnhMetaFile(memH, New IntPtr(0))
                            Finally

                            End Try
                        End If
                        ' Formats with a null handle or a failed lock produce no entry, so only
                        ' data that was actually read is restored.
                        If Not cbData Is Nothing Then mClipboardDatas.Add(cbData)    '配列に追加
                    End If
                Finally

                End Try
                pFormat = EnumClipboardFormats(pFormat)
            End While
        Finally
            CloseClipboard()
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the clipboard contents with the entries from the last BackupClipboard, in the same
    ''' order and with the same retry rule for opening. EmptyClipboard also makes hWnd the clipboard
    ''' owner.
    ''' </summary>
    Public Sub RestoreClipboard(ByVal hWnd As IntPtr)
        Dim ret As Boolean
        Dim iTryCount As Integer
        Dim cbData As ClipboardData = Nothing
        Try
            For iTryCount = 0 To 5  '失敗なら５回トライする
                ret = OpenClipboard(hWnd)
                If ret = True Then Exit For '成功
                Threading.Thread.Sleep(10)  'インターバルも設ける
            Next
            If ret <> True Then
                '失敗
                Throw New System.Exception(My.Resources.ClipboardContorl_OpenClipboardFailed)
            End If
            'クリップボードを空にする
            EmptyClipboard()
            '保存しておいたデータをクリップボードにセットする
            For Each cbData In mClipboardDatas
                Dim hMem As IntPtr = New IntPtr(0)
                Dim pMem As IntPtr = New IntPtr(0)
                Dim hSetMem As IntPtr = New IntPtr(0)
                'CF_ENHMETAFILE以外はコピーをとる
                If cbData.Format <> CF_ENHMETAFILE Then
                    Try
                        ' Each entry gets a fresh block so the stored buffer stays intact for
                        ' later restores; Size bytes are allocated and exactly Size bytes are
                        ' copied in.
                        hMem = GlobalAlloc(GHND, cbData.Size)
                        If hMem = New IntPtr(0) Then
                            Throw New System.Exception(My.Resources.ClipboardContorl_GlobalAllocFailed)
                        End If

                        pMem = GlobalLock(hMem)
                        If pMem = New IntPtr(0) Then
                            ' Freed here because pMem is still zero, so the Finally below frees
                            ' nothing itself.
                            GlobalFree(hMem)
                            Throw New System.Exception(My.Resources.ClipboardContorl_GlobalLockFailed)
                        End If

                        System.Runtime.InteropServices.Marshal.Copy(cbData.Buffer, 0, pMem, cbData.Size)
                        ' After a successful SetClipboardData the system owns hMem, so the Finally
                        ' only unlocks it. On failure the Finally unlocks and frees the block, and
                        ' the loop goes on to the next format without throwing.
                        hSetMem = SetClipboardData(cbData.Format, hMem)
                    Finally
                        If hSetMem <> New IntPtr(0) Then GlobalUnlock(hMem)
                        If hSetMem = New IntPtr(0) Then
                            If pMem <> New IntPtr(0) Then
                                GlobalUnlock(hMem)
                                GlobalFree(hMem)
                            End If
                        End If
                    End Try
                Else
                    Try
                        ' Copied again so the stored handle survives another restore. The copy
                        ' given to SetClipboardData becomes the system's, while a rejected copy is
                        ' deleted before the throw. A throw ends the restore early and leaves
                        ' later formats unset, but the clipboard is still closed.
                        hMem = CopyEnhMetaFile(cbData.EhnMetaH, New IntPtr(0))
                        If hMem <> New IntPtr(0) Then
                            hSetMem = SetClipboardData(cbData.Format, hMem) 'OKならこのオブジェクトは開放役割が移る

                            If hSetMem = New IntPtr(0) Then
                                DeleteEnhMetaFile(hMem)
                                Throw New System.Exception(My.Resources.ClipboardContorl_SetClipboardDataFailed)
                            End If
                        Else
                            Throw New System.Exception(My.Resources.ClipboardContorl_CopyEnhMetaFileFailed)
                        End If
                    Finally

                    End Try
                End If
            Next
        Finally
            CloseClipboard()
        End Try
    End Sub


#End Region

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' 重複する呼び出しを検出するには
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                mClipboardDatas.Clear()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


#End Region

#End Region


End Class
