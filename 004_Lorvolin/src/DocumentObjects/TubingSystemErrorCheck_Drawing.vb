' Drawing-side variant of the tubing system error check, built on the base check.
Namespace DocumentObjects
''' <summary>
''' Tubingの配管をチェックするクラスを表す図面用クラス
''' </summary>
Partial Public Class TubingSystemErrorCheck_Drawing
    Inherits TubingSystemErrorCheck

#Region "コンストラクタ"
    ''' <summary>
    ''' TubingSystemErrorCheck_Drawingの新しいインスタンスを生成します
    ''' </summary>
    Public Sub New(ts As TubingSystem)
        ' Hands the tubing system unchanged to the base constructor; no other setup happens here.
        MyBase.New(ts)
    End Sub
#End Region


End Class
End Namespace
