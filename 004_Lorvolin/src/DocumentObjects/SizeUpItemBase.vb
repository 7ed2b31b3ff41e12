' Base for one kind of automatic size-up step. It holds the AutoSizeUp instance it works for and
' its SizeUpTypes value. Each subclass decides through IsTarget whether a tubing system applies
' and does the change in SizeUp, and can leave text in _sizeUpMessage for callers to read through
' SizeUpMessage. Dispose drops the AutoSizeUp reference.
Namespace DocumentObjects
    Public MustInherit Class SizeUpItemBase
        Implements IDisposable

        Protected _asu As AutoSizeUp = Nothing
        Protected _sizeUpType As SizeUpTypes = SizeUpTypes.None
        ''' <summary>
        ''' 内部処理で自動サイズアップ時に状況クラスインスタンス変数にセットするためのサイズアップメッセージ
        ''' </summary>
        Protected _sizeUpMessage As String = ""

        Public Sub New(asu As AutoSizeUp, sizeUpType As SizeUpTypes)
            _asu = asu
            _sizeUpType = sizeUpType
        End Sub

        Public ReadOnly Property SizeUpType As SizeUpTypes
            Get
                Return _sizeUpType
            End Get
        End Property

        Public ReadOnly Property SizeUpMessage As String
            Get
                Return _sizeUpMessage
            End Get
        End Property

        Public MustOverride Function IsTarget(ts As TubingSystem) As Boolean    '$043 M-UP

        Public MustOverride Function SizeUp(ts As TubingSystem) As Boolean

        Private disposedValue As Boolean ' 重複する呼び出しを検出するには

        ''' <summary>
        ''' disposedValue makes repeat calls do nothing. The AutoSizeUp reference is cleared only
        ''' when disposing is True, so SizeUp and IsTarget in subclasses find _asu Nothing after
        ''' Dispose.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    _asu = Nothing
                End If
                Me.disposedValue = True
            End If
        End Sub

        ' このコードは、破棄可能なパターンを正しく実装できるように Visual Basic によって追加されました。
        Public Sub Dispose() Implements IDisposable.Dispose
            ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(disposing As Boolean) に記述します。
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
