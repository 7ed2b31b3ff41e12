' Represents a group that frames its child shapes; it has no outline or fill of its own, and its
' size and aspect are locked at construction. RefreshBefore derives the group's rectangle from the
' bounds of its non-group child shapes, measured after undoing the group's rotation about its pin.
' It updates Width, Height and the pin only when the rounded size changes. Resizing through an
' edit handle turns the new size into scale factors and passes them to ChangeScale with the angle
' briefly set to zero. Point searches never report a hit, and the move preview is drawn only for a
' top-level group or one with ParentAsync set.
Imports System
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D


''' <summary>
''' Groupオブジェクト情報
''' </summary>
''' <remarks>グループ用の図形を表します。</remarks>
<Serializable()> _
Public Class SdoGroupShape
    Inherits SdoShape


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'メンバー定数
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'メンバー変数
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'コンストラクタ
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' GroupShapeオブジェクトを初期化します。
    ''' </summary>
    ''' <param name="ownerCollection">Shapeコレクション</param>
    ''' <param name="key">キー情報</param>
    ''' <param name="layerKey">レイヤーキー情報</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ownerCollection As SdoShapeCollection, ByVal key As Integer, ByVal layerKey As Integer)
        ' The base constructor runs first; the group defaults below then overwrite the locks and
        ' the drawing flags.
        MyBase.New(ownerCollection, key, layerKey)

        '2017/9/14追加
        Me.SizeLocked = True
        Me.AspectLocked = True
        ' With line and fill drawing off, the group has no outline or fill of its own in standard
        ' drawing.
        Me.LineDraw = False
        Me.FillDraw = False
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'プロパティー
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''' <summary>
    ''' この図形の形を表す値を取得します。
    ''' </summary>
    ''' <returns>図形の形</returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ShapeType() As SdoShapeTypes
        Get
            Return SdoShapeTypes.グループ
        End Get
    End Property

    ''' <summary>
    ''' 自身の次元を取得します。
    ''' </summary>
    ''' <value>自身の次元</value>
    ''' <returns>自身の次元</returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ShapeDimension As SdoShapeDimensions
        Get
            Return SdoShapeDimensions.次元2
        End Get
    End Property

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'イベント
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'メソッド
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' 自身の移動描画を行います。
    ''' </summary>
    ''' <param name="d">Shapeオブジェクト描画に必要なデータ群</param>
    ''' <param name="offsetX">X方向移動量</param>
    ''' <param name="offsetY">Y方向移動量</param>
    ''' <remarks></remarks>
    Protected Overrides Sub DrawMovingMe(ByVal d As SdoMouseActionDrawArgs, ByVal offsetX As Double, ByVal offsetY As Double)
        ' A group nested under a parent shape with ParentAsync false draws no move preview of its
        ' own; otherwise the base preview is used.
        If Me.ParentAsync = True OrElse Me.ParentShapeKey = -1 Then
            MyBase.DrawMovingMe(d, offsetX, offsetY)
        End If
    End Sub

    ''' <summary>
    ''' 指定したポイントがShape上に存在するか確認します。
    ''' </summary>
    ''' <param name="searchPoint">確認ポイント座標</param>
    ''' <param name="foundPoint">Shape上で一番近い点を探す際に探索を行うポイント座標</param>
    ''' <param name="foundLinePoint1">[foundPoint指定時]Shape上で一番近い点が見つかった際の辺のポイント座標1</param>
    ''' <param name="foundLinePoint2">[foundPoint指定時]Shape上で一番近い点が見つかった際の辺のポイント座標2</param>
    ''' <returns>ポイントが存在する場合true</returns>
    ''' <remarks></remarks>
    Public Overrides Function SearchPointOnLine(ByRef searchPoint As SdoPoint, ByRef foundPoint As SdoPoint, ByRef foundLinePoint1 As SdoPoint, ByRef foundLinePoint2 As SdoPoint) As Boolean
        'Shapeの条件を満たさないため、外します。
        Return False
    End Function

    ''' <summary>
    ''' 編集ハンドル移動時の描画表示を行います。
    ''' </summary>
    ''' <param name="d">マウス動作で使用するパラメータ群</param>
    ''' <param name="editHandle">移動確認を行う編集ハンドル</param>
    ''' <param name="offsetX">X方向移動量</param>
    ''' <param name="offsetY">Y方向移動量</param>
    ''' <remarks></remarks>
    Public Overrides Sub DrawEditHandleMoving(ByVal d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)
        '矩形系処理
        DrawEditHandleMovingOfRectType(d, editHandle, offsetX, offsetY)
    End Sub

    ''' <summary>
    ''' オブジェクト自身の情報分、移動させるように調整します。
    ''' </summary>
    ''' <param name="editHandle">移動させる編集ハンドル</param>
    ''' <param name="offsetX">X方向移動量</param>
    ''' <param name="offsetY">Y方向移動量</param>
    ''' <remarks></remarks>
    Public Overrides Sub MoveHandleOffset(ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)
        ' The move handle just translates the group. Any other handle is resolved with the
        ' rectangle-type calculation shared with SdoRectangleShape.
        If editHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
            Me.MoveOffset(offsetX, offsetY)
        Else
            Dim values As SdoRectangleShape.EditHandleMovedValues = Me.GetEditHandleMovedValuesOfRectType(editHandle, offsetX, offsetY)
            ' Resize scales about the fixed point, and then Pin is overwritten with the pin from
            ' the handle calculation, so that value wins over whatever ChangeScale produced.
            Me.Resize(values.FixedPoint, values.Width, values.Height)
            Me.Pin = values.Pin
        End If
    End Sub


    ''' <summary>
    ''' 2017/01/30追加
    ''' オブジェクトのリサイズを行います。
    ''' </summary>
    ''' <param name="pin">基点となるピン座標</param>
    ''' <param name="width">変更後の幅</param>
    ''' <param name="height">変更後の高さ</param>
    ''' <remarks></remarks>
    Public Overridable Sub Resize(ByVal pin As SdoPoint, ByVal width As Double, ByVal height As Double)
        ' Both scales default to 1, so a zero current width or height leaves that axis unscaled
        ' instead of dividing by zero. Example: width 50 resized to 100 gives sclX 2.
        Dim sclX As Double = 1.0
        Dim sclY As Double = 1.0

        If Me.Width <> 0 Then sclX = width / Me.Width
        If Me.Height <> 0 Then sclY = height / Me.Height

        ' The angle is held at zero while ChangeScale runs and restored afterwards, so the scaling
        ' happens as it would for an unrotated group.
        Dim angleOrg As Double = Me.Angle
        Me.Angle = 0.0#
        Me.ChangeScale(pin, sclX, sclY)
        Me.Angle = angleOrg
    End Sub

    ''' <summary>
    ''' オブジェクト情報の再計算を実施します。
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub RefreshBefore()
        ' WorkDatas is emptied first. If no child qualifies, it stays empty and Width, Height and
        ' the pin keep their values.
        Me.WorkDatas.Clear()

        Dim shps As SdoShapeList = GetAllChildShapeList()

        If shps.Count <> 0 Then
            Dim exist As Boolean = False
            ' InitMaxMin starts an empty extent that each AddMaxMin call widens.
            Dim rr As SdoRectRegion = New SdoRectRegion
            rr.InitMaxMin()
            For Each shp As SdoShape In shps
                '1.2.1改良(１)
                If shp.ShapeType <> SdoShapeTypes.グループ AndAlso shp.ParentAsync = False Then
                    '回転の逆をかける(子図形の場合は移動していないので行う必要がある)
                    Dim wpc As SdoPointCollection = New SdoPointCollection(shp.WorkDatas)
                    ' Nested groups and children with ParentAsync set are left out. Each remaining
                    ' child's points are rotated about the group pin by minus the group angle on a
                    ' new collection, so the bounds are measured in the group's unrotated frame.
                    wpc.Rotation(_pin, -Me.AngleRadians)
                    rr.AddMaxMin(wpc.GetRectRegion)
                    exist = True
                End If
            Next

            ' The four corners are stored as left-bottom, right-bottom, right-top, left-top; Y2 is
            ' the top edge, as the LeftTop pin case also uses Y2.
            If exist = True Then
                '存在して場合
                Me.WorkDatas.Add(rr.X1, rr.Y1)
                Me.WorkDatas.Add(rr.X2, rr.Y1)
                Me.WorkDatas.Add(rr.X2, rr.Y2)
                Me.WorkDatas.Add(rr.X1, rr.Y2)


                ' Sizes are compared after GetRoundPointValue, so tiny floating differences do not
                ' count as a size change.
                Dim wid As Double = SdoPoint.GetRoundPointValue(rr.Width)
                Dim hei As Double = SdoPoint.GetRoundPointValue(rr.Height)

                'サイズに変化があったら(元あったﾃﾞｰﾀｰと正規化したﾃﾞｰﾀｰの比較)
                If SdoPoint.GetRoundPointValue(Me.Width) <> wid OrElse SdoPoint.GetRoundPointValue(Me.Height) <> hei Then
                    Me.Width = wid
                    Me.Height = hei

                    ' prev_pin keeps the old pin. For a rotated group, the new pin is rotated
                    ' about it by the group angle back into world position, and WorkDatas is
                    ' shifted by the same displacement; an unrotated group takes the new pin
                    ' directly.
                    Dim prev_pin As SdoPoint = _pin
                    Dim newPin As SdoPoint = New SdoPoint
                    ' The new pin is placed on the unrotated bounds according to the pin type.
                    ' Example: bounds X 0–10 and Y 0–5 give (0, 0) for LeftBottom, (5, 2.5) for
                    ' CenterMiddle and (10, 5) for RightTop.
                    Select Case _pinType
                        Case SdoShapePinTypes.LeftTop
                            newPin = New SdoPoint(rr.X1, rr.Y2)
                        Case SdoShapePinTypes.LeftMiddle
                            newPin = New SdoPoint(rr.X1, (rr.Y1 + rr.Y2) / 2.0#)
                        Case SdoShapePinTypes.LeftBottom
                            newPin = New SdoPoint(rr.X1, rr.Y1)
                        Case SdoShapePinTypes.CenterTop
                            newPin = New SdoPoint((rr.X1 + rr.X2) / 2.0#, rr.Y2)
                        Case SdoShapePinTypes.CenterMiddle
                            newPin = New SdoPoint((rr.X1 + rr.X2) / 2.0#, (rr.Y1 + rr.Y2) / 2.0#)
                        Case SdoShapePinTypes.CenterBottom
                            newPin = New SdoPoint((rr.X1 + rr.X2) / 2.0#, rr.Y1)
                        Case SdoShapePinTypes.RightTop
                            newPin = New SdoPoint(rr.X2, rr.Y2)
                        Case SdoShapePinTypes.RightMiddle
                            newPin = New SdoPoint(rr.X2, (rr.Y1 + rr.Y2) / 2.0#)
                        Case SdoShapePinTypes.RightBottom
                            newPin = New SdoPoint(rr.X2, rr.Y1)
                    End Select

                    '回転している場合
                    '0.1.1.修正(１)
                    '0.1.1.修正(２)?
                    If Me.Angle <> 0.0# Then
                        '回転している場合
                        _pin = SdoTools.GetRotationPoint(newPin, prev_pin, AngleRadians())
                        '再調整
                        Me.WorkDatas.Offset(_pin.X - newPin.X, _pin.Y - newPin.Y)
                    Else
                        '回転していない場合
                        _pin = newPin
                    End If
                End If
            End If
        End If
    End Sub
End Class
