''' <summary>
''' 図形編集時に使用するハンドルのコレクションを表すクラス
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class SdoShapeEditHandleCollection
    Inherits List(Of SdoShapeEditHandle)

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' ハンドルの追加
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Overloads Sub Add(ByVal handleType As SdoShapeEditHandleTypes, _
                                         ByVal point As SdoPoint, _
                                         ByVal locked As Boolean, _
                                         ByVal pinFlag As Boolean, _
                                         ByVal vertexesPointIndex As Integer)
        ' This overload passes the lock straight through with no size-lock conversion; a call with
        ' an Integer fifth argument resolves here, with pinFlag as the fourth argument.
        MyBase.Add(New SdoShapeEditHandle(handleType, point, locked, pinFlag, vertexesPointIndex, False, SdoFunctionPointTypes.ConnectPoint))
    End Sub

    ''' <summary>
    ''' ハンドルの追加
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Overloads Sub Add(ByVal handleType As SdoShapeEditHandleTypes, _
                                         ByVal point As SdoPoint, _
                                         ByVal moveLocked As Boolean, _
                                         ByVal sizeLocked As Boolean, _
                                         Optional ByVal pinFlag As Boolean = False, _
                                         Optional ByVal vertexesPointIndex As Integer = -1, _
                                         Optional ByVal functionPointStatus As Boolean = False, _
                                         Optional ByVal functionPointType As SdoFunctionPointTypes = SdoFunctionPointTypes.ConnectPoint)
        ' With four arguments only this overload applies, so the fourth Boolean means sizeLocked
        ' here, not pinFlag.
        Dim locked As Boolean = moveLocked

        'サイズ変更がロックされている場合は調整点以外を移動ハンドルにする
        If Not locked Then
            ' The conversion applies only when moving is allowed; e.g. 右下 with moveLocked False
            ' and sizeLocked True becomes 移動, but with moveLocked True it stays 右下 and is added
            ' locked.
            If sizeLocked AndAlso Not (handleType = SdoShapeEditHandleTypes.調整点) Then
                handleType = SdoShapeEditHandleTypes.移動
            End If
        End If

        ' The size lock is not stored; it only shows through the changed handle type.
        MyBase.Add(New SdoShapeEditHandle(handleType, point, locked, pinFlag, vertexesPointIndex, functionPointStatus, functionPointType))
    End Sub

    ''' <summary>
    ''' 指定されたタイプのハンドルの位置を返す
    ''' </summary>
    ''' <param name="handleType">ハンドルのタイプ</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function IndexOf(ByVal handleType As SdoShapeEditHandleTypes) As Integer
        ' Returns the index of the first handle of that type, or -1 when none matches.
        Dim retValue As Integer = -1

        For index As Integer = 0 To Me.Count - 1
            If MyBase.Item(index).HandleType = handleType Then
                retValue = index
                Exit For
            End If
        Next

        Return retValue
    End Function

    ''' <summary>
    ''' 指定された座標のハンドルを返す
    ''' </summary>
    ''' <param name="handleLocation">ハンドルの座標</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetItem(ByVal handleLocation As SdoPoint) As SdoShapeEditHandle
        ' When no handle matches, the result is a handle of type None at (0, 0), so callers check
        ' HandleType instead of testing for Nothing.
        Dim retValue As New SdoShapeEditHandle(SdoShapeEditHandleTypes.None)

        For index As Integer = 0 To Me.Count - 1
            Dim handle As SdoShapeEditHandle = MyBase.Item(index)
            ' The first handle whose point is Identical wins; the result is a copy of the
            ' structure, so changing it does not change the list.
            If handle.Point.Identical(handleLocation) Then
                retValue = MyBase.Item(index)
                Exit For
            End If
        Next

        Return retValue
    End Function
End Class
