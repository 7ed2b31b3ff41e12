' Holds four display colors with their defaults and detects unsaved changes by comparing a text
' snapshot of their ARGB values with the snapshot taken when Saved was last set True. The
' constructor applies the defaults and takes a snapshot, so a new instance reads as saved until a
' color is assigned.
Option Strict On

Public Class EnvironmentColors

    '非編集セル背景色
    Public NonEditCellBack As Color
    '点記号選択枠
    Public PointTableChoiceBorder As Color
    '黒点の色
    Public PointsGoodFore As Color
    '灰色点の色
    Public PointsBadFore As Color

    '変更判定のため設定値を保管する
    Protected saveMemberTexts As String = Nothing
    ''' <summary>
    ''' One ARGB integer per line, so equal colors give equal text. The result is never empty, so it
    ''' cannot match a Nothing snapshot.
    ''' </summary>
    Protected Function GetMemberTexts() As String
        Return _
            NonEditCellBack.ToArgb.ToString & Environment.NewLine & _
            PointTableChoiceBorder.ToArgb.ToString & Environment.NewLine & _
            PointsGoodFore.ToArgb.ToString & Environment.NewLine & _
            PointsBadFore.ToArgb.ToString & Environment.NewLine
    End Function

    ''' <summary>デフォルトに戻す</summary>
    Public Sub Reset()
        NonEditCellBack = Color.FromArgb(230, 230, 230)
        PointTableChoiceBorder = Color.FromArgb(255, 128, 255)
        PointsGoodFore = Color.Blue
        PointsBadFore = Color.Red
    End Sub

    ''' <summary>保管済みフラグ</summary>
    Public Property Saved() As Boolean
        Get
            Return GetMemberTexts() = saveMemberTexts
        End Get
        Set(ByVal value As Boolean)
            If value Then
                saveMemberTexts = GetMemberTexts()
            Else
                saveMemberTexts = Nothing
            End If
        End Set
    End Property

    ''' <summary>デフォルト値で生成</summary>
    Public Sub New()
        Reset()
        saveMemberTexts = GetMemberTexts()
    End Sub

    ''' <summary>クローン生成</summary>
    Public Function Clone() As EnvironmentColors
        ' The copy also carries saveMemberTexts, so its Saved value starts equal to the source's.
        Return CType(Me.MemberwiseClone, EnvironmentColors)
    End Function

    ''' <summary>ほかの設定をコピーする</summary>
    Public Sub Import(ByVal sourceColors As EnvironmentColors)
        Me.NonEditCellBack = sourceColors.NonEditCellBack
        Me.PointTableChoiceBorder = sourceColors.PointTableChoiceBorder
        Me.PointsGoodFore = sourceColors.PointsGoodFore
        Me.PointsBadFore = sourceColors.PointsBadFore
    End Sub
End Class
