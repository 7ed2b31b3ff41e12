' Declares the nested enumerations of PrintCaptureModeSystemDiagram: keys for print blocks, a page
' setting, and column indexes for several tables. Each column enum numbers its members from zero
' in declaration order and ends with a max member that repeats the last column's index, so the
' column count is max + 1.
Imports System.Drawing
Imports Belnedex.CadRuntime
Imports Belnedex.Utilities

Imports Lorvolin.Caddrawing
Imports Lorvolin.DocumentObjects
Imports Lorvolin.Calculations.TubingSystem


Namespace PrintObjects

  Partial Public Class PrintCaptureModeSystemDiagram
    Inherits PrintDocumentBase

#Region "内部変数"

    ''' <summary>
    ''' Members take the values 0, 1, 2 and so on in declaration order, with None as 0, so inserting
    ''' a key shifts the value of every key after it.
    ''' </summary>
    Private Enum PrintBlockKeys
      None
      タイトル
      限界濃度
      備考
      配管サイズ
      Renewal_配管サイズ
      Renewal_配管サイズ判定結果
      Renewal_冷凍機油追加チャージ量
      配管長チェック
      継手リスト
      機器リスト
      操作配線線種
      コントローラ一覧
      配線部材等の名称
      電源配線線種
      電源線こう長
    End Enum

#End Region

#Region "内部構造体"

    ''' <summary>
    ''' No member equals 0, so an unassigned variable of this type holds 0, which is neither None
    ''' nor any named setting.
    ''' </summary>
    Public Enum CaptureModeDiagramPageSettings
      None = -1
      AllFloors = 1
      SingleFloor = 2
    End Enum

    Private Enum PowerMarkColumns
      記号
      名称
      max = 1
    End Enum

    Private Enum LineTypeColumns
      線種
      名称
      max = 1
    End Enum

    Private Enum UnitListColumns
      タイプ
      品番
      _1
      _2
      _3
      _4
      max = 5
    End Enum

    Private Enum NameColumns
      物件名称_タイトル
      物件名称
      周波数_タイトル
      周波数
      max = 3
    End Enum

    Private Enum JointTypeColumns
      記号
      継手類種類
      品番
      _1
      _2
      _3
      _4
      max = 6
    End Enum

    Public Enum LimitDensityColumns
      記号
      冷媒量_室容量
      max = 1
    End Enum

    Public Enum TubingLengthColumns
      許容範囲
      _1
      _2
      _3
      _4
      max = 4
    End Enum

    Public Enum TubingSizeColumnsHeader
      記号
      配管サイズ
      _1
      _2
      _3
      _4
      max = 5
    End Enum

    Private Enum ControllerColumns
      記号
      コントローラ等の名称
      品番
      max = 2
    End Enum

    Private Enum ControlWireColumns
      図面線種
      操作線の名称
      max = 1
    End Enum

    Private Enum PowerWireColumns
      線種
      名称
      max = 1
    End Enum

    Private Enum PowerWireWidthColumns
      系統
      記号
      最小太さ
      太さ1
      太さ2
      太さ3
      太さ4
      太さ5
      太さ6
      ''' <summary>
      ''' Example: 系統 is 0 and 太さ6 is 8, so max = 8 gives nine columns; because max is set by hand,
      ''' it must be raised when a column is added.
      ''' </summary>
      max = 8
    End Enum

#End Region

  End Class

End Namespace
