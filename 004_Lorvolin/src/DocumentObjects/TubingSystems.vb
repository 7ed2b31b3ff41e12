' Keeps the document's TubingSystem objects in a keyed collection and builds each new one through
' the document root's ObjectCreator, using the drawing mode that Add stores in a field just before
' delegating to the base Add. It also tracks one active system and raises
' ActiveTubingSystemChanged when that reference changes. Removal first strips the system out of
' the batch print items, then drops it from the collection. Helpers produce texts and riser base
' names not yet used by other systems.
Namespace DocumentObjects
Public Class TubingSystems
    Inherits DocumentDataCountKeyCollectionBase(Of TubingSystems, TubingSystem)

    '性能改善策としてアクティブな系統のみエラーチェックをするかのフラグ（棒図のみ）
    Private _isAllErrorCheckFlag As Boolean = False

    Public Sub New(ByVal document As Document)
        MyBase.New(document)
    End Sub

    Private _newDrawingMode As DrawingModeKeys = DrawingModeKeys.系統図

    Public Overridable Overloads Function Add(ByVal text As String, ByVal drawingMode As DrawingModeKeys) As TubingSystem
        ' The mode goes into a field because CreateItem(key), which builds the item, has no mode
        ' parameter; the value stays in effect for any later CreateItem(key) call until Add sets
        ' it again.
        _newDrawingMode = drawingMode
        Return Add(newKey, text)
    End Function

    ''' <summary>
    ''' Builds an item with an explicit mode and leaves _newDrawingMode untouched.
    ''' </summary>
    Protected Overloads Function CreateItem(ByVal key As Integer, ByVal drawingMode As DrawingModeKeys) As Object
        Return _document.Root.ObjectCreator.CreateTubingSystem(Me, key, drawingMode)
    End Function

    Protected Overrides Function CreateItem(ByVal key As Integer) As Object
        Dim ret = _document.Root.ObjectCreator.CreateTubingSystem(Me, key, _newDrawingMode)
        Return ret
    End Function

    Public Overrides Function GetUniqueText(ByVal prefixText As String) As String
        Dim uniqueText As String = prefixText
        ' A prefix not ending in a digit gets "1" appended, so "Sys" is tried as "Sys1" while
        ' "Sys3" is tried as it stands; an empty prefix is left empty.
        If (uniqueText.Length > 0) AndAlso ("0123456789".IndexOf(Right(uniqueText, 1), 0) < 0) Then
            uniqueText &= "1"
        End If

        ' Keeps incrementing the trailing number until ItemOfText finds no item with that text.
        Do While ItemOfText(uniqueText) IsNot Nothing
            uniqueText = Utilitys.TextTools.NumberIncrement(uniqueText)
        Loop
        Return uniqueText
    End Function

    Public Event ActiveTubingSystemChanged(ByVal activeSystem As TubingSystem)

    Private WithEvents _activeSystem As TubingSystem = Nothing
    Public Property ActiveSystem As TubingSystem
        Get
            Return _activeSystem
        End Get
        Set(value As TubingSystem)
            ' Only a change of reference raises the event, so assigning the current system again
            ' is silent.
            If value IsNot _activeSystem Then
                _activeSystem = value
                RaiseEvent ActiveTubingSystemChanged(_activeSystem)
            End If
        End Set
    End Property
    Public Property IsAllErrorCheckFlag As Boolean
        Get
            Return _isAllErrorCheckFlag
        End Get
        Set(value As Boolean)
            _isAllErrorCheckFlag = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the same range to every system in enumeration order.
    ''' </summary>
    Public Sub ErrorCheck(Optional ByVal errorCheckRange As ErrorCheckRangeKeys = ErrorCheckRangeKeys.All)
        For Each item As TubingSystem In Me
            item.ErrorCheck(errorCheckRange)
        Next
    End Sub

    Public Sub SortByOrder()
    End Sub

    ''' <summary>
    ''' 内部処理用。一般はTubingSystem.Removeを使用。
    ''' 削除の終了時にサイン待ち図面を削除するためRaiseEventしない
    ''' </summary>
    Public Overrides Sub Remove(ByVal item As TubingSystem)
        Dim isReload As Boolean
        ' Each removal of a detail breaks out and restarts the whole scan, because the collections
        ' cannot be changed while For Each walks them; the loop ends after a full pass that
        ' removes nothing.
        Do
            isReload = False
            '一括印刷から削除
            For Each printItem As SystemDiaglamPrintItem In _document.SystemDiagramPrintItems
                For Each detail In printItem.Details
                    If detail.TubingSystem Is item Then
                        printItem.Details.Remove(detail)
                        isReload = True
                        Exit For
                    End If
                Next
                ' A print item whose last detail was removed is itself dropped from the document's
                ' print items.
                If printItem.Details.Count = 0 Then
                    _document.SystemDiagramPrintItems.Remove(printItem)
                End If
                If isReload Then Exit For
            Next
        Loop While isReload

        ' Base removal runs only after no print detail refers to the system any more.
        MyBase.Remove(item)
    End Sub
    Public Function GetBaseRiserName(ByVal system As TubingSystem) As String
        Dim nowName = "A"
        ' Starts at "A" and moves to the next character code until no other system uses the name;
        ' if others hold "A" and "B", the result is "C". The passed system is skipped, so it can
        ' keep its own name.
        Do
            Dim isOK = True
            For Each item As TubingSystem In Me
                If item IsNot system Then
                    If item.RiserBaseName = nowName Then
                        isOK = False
                        Exit For
                    End If
                End If
            Next
            If isOK Then Exit Do
            nowName = Chr(Asc(nowName) + 1)
        Loop
        Return nowName
    End Function
End Class
End Namespace
