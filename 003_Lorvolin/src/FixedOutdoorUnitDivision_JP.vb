Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects


''' <summary>
''' 【運用時】室外機シリーズ管理クラス
''' </summary>
''' <remarks>「運用時仕様」と「固定値データ」を保存するクラス</remarks>
<Serializable()> _
Public Class FixedOutdoorUnitDivision_JP
    Inherits FixedOutdoorUnitDivision

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="ownerCollection">呼び出し元コレクション</param>
    ''' <param name="key">このアイテムのKEY</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ownerCollection As FixedOutdoorUnitDivisions, ByVal key As Integer)

        ' Only forwards to the base. The class adds no fields, so serialization covers base state
        ' alone.
        MyBase.New(ownerCollection, key)
    End Sub
End Class
