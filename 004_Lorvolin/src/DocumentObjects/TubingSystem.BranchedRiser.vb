' AutoCreateBranchedRiser starts from a riser shape clicked on the drawing and builds a branch
' from it. It checks the riser, asks for a target floor through the riser property dialog, and
' adds a linked riser pair on the active and chosen floors. It adds middle-floor risers on any
' floors in between, then three polylines on the active floor. Every object it creates gets one
' generate-group key, and it ends by redrawing every floor page. RefreshElevation updates
' elevations only in plan-view drawing mode.
Imports Lorvolin.PpgGlobalModule
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects

Namespace DocumentObjects

  Partial Public Class TubingSystem
    Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

    '-------------------------------------------------------------------------------
    '　選択されたライザーから分岐ライザーを自動的に作成します
    '
    '　[引　数] riserShape：ライザーの操作シェイプ
    '　[戻り値] なし
    '-------------------------------------------------------------------------------
    Public Sub AutoCreateBranchedRiser(ByVal riserShape As Belnedex.DrawingObjects.SdoShape)

      ' If the tag is missing or is not a Riser, the sub returns with no message.
      If Not riserShape.Tag Is Nothing AndAlso TypeOf (riserShape.Tag) Is Riser Then

        Dim clickedRiser As Riser = riserShape.Tag

        ' Middle-floor risers are rejected with the warning in the Else branch further down. Only
        ' top or bottom risers can start a branch.
        If Not clickedRiser.State = RiserStateKeys.中間階 Then

          '枝分かれしているライザーがある場合は自動生成は行えない
          If (0 < clickedRiser.InItems.Count AndAlso TypeOf (clickedRiser.InItems(0)) Is Tube) OrElse _
             (0 < clickedRiser.OutItems.Count AndAlso TypeOf (clickedRiser.OutItems(0)) Is Tube) Then
            ' Only the first in-item and out-item are checked; if either is a Tube, the riser is
            ' treated as already branched and nothing is created.
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.全般, 31), _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
          End If

          '設定するべき階のリストの作成
          Dim floors As New List(Of Floor)
          ' The dialog offers just two floors: the clicked riser's own floor and the floor it
          ' connects to.
          floors.Add(clickedRiser.Floor)
          floors.Add(clickedRiser.ConnectedFloor)

          'ライザー設定ダイアログのインスタンスを生成する
          Dim dialog As New DialogObjects.RiserPropertyDialog(_root, Nothing, floors)

          'ライザー名称の設定
          If RiserBaseName = "" Then
            ' The base name is computed once and kept in RiserBaseName, so later calls reuse it
            ' unless it is empty again.
            RiserBaseName = OwnerCollection.GetBaseRiserName(Me)
          End If
          dialog.RiserName = RiserBaseName

          'ライザー設定ダイアログを表示する
          If dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            ' Pressing OK without checking a floor creates nothing.
            If Not dialog.CheckedFloor Is Nothing Then

              '編集履歴情報の設定用にUndoBufferをクリアする
              Me.ResetUndoBuffer()

              'グループキーの生成
              Dim genGroupKey As Integer = Me.GetFreeGenerateGroupKey

              '配置座標の設定
              Dim mainConnectorPosition As SdoPoint = clickedRiser.Shape.Pin
              ' The layout goes upward from the clicked riser's pin, because Y decreases. For a
              ' pin at (1000, 5000), the second connector is (1000, 4400), the riser is (1000,
              ' 3800), and the third connector is (1600, 4400).
              Dim distance As Integer = 600
              Dim secondConnectorPosition As New SdoPoint(mainConnectorPosition.X, mainConnectorPosition.Y - distance)
              Dim riserPosition As New SdoPoint(mainConnectorPosition.X, secondConnectorPosition.Y - distance)
              Dim thirdConnectorPosition As New SdoPoint(secondConnectorPosition.X + distance, secondConnectorPosition.Y)

              'クリックされたライザーとチェックした階のライザー情報の設定
              clickedRiser.GenerateGroupKey = genGroupKey

              '現在表示されている階のライザーの設定
              Dim primaryRiser As Riser = Risers.Add()
              ' The primary riser always goes on the active floor. Like the clicked riser, the
              ' middle risers and the tubes below, it takes genGroupKey.
              primaryRiser.RiserName = dialog.RiserName
              primaryRiser.Floor = ActiveFloor
              primaryRiser.GenerateGroupKey = genGroupKey

              '選択した階のライザーの設定
              Dim secondaryFloor As Floor = dialog.CheckedFloor

              Dim secondaryRiser As Riser = Risers.Add()
              secondaryRiser.RiserName = dialog.RiserName
              secondaryRiser.Floor = secondaryFloor
              secondaryRiser.GenerateGroupKey = genGroupKey
              ' A secondary floor with a lower index in the document's floor list gives 上階;
              ' otherwise the state is 下階. The primary riser later takes the opposite state.
              secondaryRiser.State = IIf(_ownerCollection.Document.Floors.GetFloorIndex(secondaryRiser.Floor) _
                                       < _ownerCollection.Document.Floors.GetFloorIndex(primaryRiser.Floor), _
                                         RiserStateKeys.上階, _
                                         RiserStateKeys.下階)
              ' Both end risers are placed at the same riserPosition on their own floor pages, so
              ' they line up across floors.
              secondaryRiser.Shape = _root.MainWindow.SdoWrapper.CreateSimbolShapes( _
                                       secondaryRiser.Floor.Page, _
                                       ObjectTypeKeys.ライザー, _
                                       riserPosition, _
                                       0, _
                                       ReservedLayerKeys.Accessories)
              secondaryRiser.Shape.Tag = secondaryRiser
              ' The pair reference each other through ConnectedRiser. Each shape's Tag points back
              ' to its riser so a click on it can be resolved.
              secondaryRiser.ConnectedRiser = primaryRiser

              primaryRiser.Shape = _root.MainWindow.SdoWrapper.CreateSimbolShapes( _
                                     ActiveFloor.Page, _
                                     ObjectTypeKeys.ライザー, _
                                     riserPosition, _
                                     0, _
                                     ReservedLayerKeys.Accessories)
              primaryRiser.Shape.Tag = primaryRiser
              primaryRiser.ConnectedRiser = secondaryRiser

              ' This must run after secondaryRiser.State is set, because it is derived from that
              ' state.
              primaryRiser.State = If(secondaryRiser.State = RiserStateKeys.上階, _
                                      RiserStateKeys.下階, _
                                      RiserStateKeys.上階)

              '中間階ライザーの生成
              Dim primaryFloorIndex As Integer = GetFloorIndexFromAsignedFloors(primaryRiser.Floor)
              Dim secondaryFloorIndex As Integer = GetFloorIndexFromAsignedFloors(secondaryRiser.Floor)

              ' Middle risers are needed only when the two floors are more than one position
              ' apart. For indexes 1 and 4, the loop below adds risers at positions 2 and 3.
              If (Math.Abs(primaryFloorIndex - secondaryFloorIndex) > 1) Then
                Dim index As Integer = 0
                ' The loop counter counts positions in FloorList.Values order and is compared with
                ' the indexes from GetFloorIndexFromAsignedFloors. Only floors strictly between
                ' the two ends qualify.
                For Each floor_For_Risers As Floor In FloorList.Values

                  If Not (index <= Math.Min(primaryFloorIndex, secondaryFloorIndex)) AndAlso _
                           (index < Math.Max(primaryFloorIndex, secondaryFloorIndex)) Then

                    Dim middleRiser As Riser = Risers.Add()
                    middleRiser.RiserName = dialog.RiserName
                    middleRiser.Floor = floor_For_Risers
                    middleRiser.GenerateGroupKey = genGroupKey

                    ' Middle risers use the same position, but pass 2 rather than 0 as the fourth
                    ' argument.
                    middleRiser.Shape = _root.MainWindow.SdoWrapper.CreateSimbolShapes( _
                                          middleRiser.Floor.Page, _
                                          ObjectTypeKeys.ライザー, _
                                          riserPosition, _
                                          2, _
                                          ReservedLayerKeys.Accessories)
                    middleRiser.Shape.Tag = middleRiser
                    ' Every middle riser points to the primary riser, not to its neighbours. Its
                    ' state is fixed as 中間階, which makes it ineligible for this command.
                    middleRiser.ConnectedRiser = primaryRiser

                    middleRiser.State = RiserStateKeys.中間階
                  End If

                  index += 1
                Next
              End If

              '0長さチューブのベース作成
              Dim zeroLengthTube As Tube = _tubes.Add()
              ' Two zero-length tubes run from the clicked riser's pin to the second connector,
              ' and from there to the new riser position. All three tubes are drawn only on the
              ' active floor's page.
              zeroLengthTube.Floor = ActiveFloor
              zeroLengthTube.GenerateGroupKey = genGroupKey
              zeroLengthTube.IsZeroLength = True
              zeroLengthTube.Shape = _activeFloor.Page.Shapes.AddPolyline(ReservedLayerKeys.RefrigerantTubing)
              zeroLengthTube.Shape.Tag = zeroLengthTube
              zeroLengthTube.Shape.Vertexes.Add(mainConnectorPosition)
              zeroLengthTube.Shape.Vertexes.Add(secondConnectorPosition)
              ' The shape is initialized after its two vertices are added and before Refresh.
              _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(zeroLengthTube.Shape, InputModeTypes.None, 0)
              zeroLengthTube.Shape.Refresh()

              Dim zeroLengthTube2 As Tube = _tubes.Add()
              zeroLengthTube2.Floor = ActiveFloor
              zeroLengthTube2.GenerateGroupKey = genGroupKey
              zeroLengthTube2.IsZeroLength = True
              zeroLengthTube2.Shape = _activeFloor.Page.Shapes.AddPolyline(ReservedLayerKeys.RefrigerantTubing)
              zeroLengthTube2.Shape.Tag = zeroLengthTube2
              zeroLengthTube2.Shape.Vertexes.Add(secondConnectorPosition)
              zeroLengthTube2.Shape.Vertexes.Add(riserPosition)
              _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(zeroLengthTube2.Shape, InputModeTypes.None, 0)
              zeroLengthTube2.Shape.Refresh()

              '0長さチューブへの接続チューブのベース作成
              Dim connectTube As Tube = _tubes.Add()
              connectTube.Floor = ActiveFloor
              connectTube.GenerateGroupKey = genGroupKey
              ' This tube is flagged as not zero-length. It runs horizontally from the second
              ' connector to the third, giving the branch a tube to extend from.
              connectTube.IsZeroLength = False
              connectTube.Shape = _activeFloor.Page.Shapes.AddPolyline(ReservedLayerKeys.RefrigerantTubing)
              connectTube.Shape.Tag = connectTube
              connectTube.Shape.Vertexes.Add(secondConnectorPosition)
              connectTube.Shape.Vertexes.Add(thirdConnectorPosition)
              _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(connectTube.Shape, InputModeTypes.None, 0)
              connectTube.Shape.Refresh()

              '再描画の実行
              _root.MainWindow.SdoWrapper.SetRefreshFlg_All(True)
              ' The refresh flag is set on all shapes first, so this post-edit step processes
              ' everything.
              _root.MainWindow.SdoWrapper.AfterEditProcedure(False, Nothing, Nothing)

              ' Every floor is redrawn, not just the active one, because risers were added to
              ' other floor pages. Shape order is collected before each Draw.
              For Each drawFloor As Floor In FloorList.Values
                _root.MainWindow.SdoWrapper.CollectShapeOrder(drawFloor.Page.Shapes)
                drawFloor.Page.Draw()
              Next

            End If

          End If
        Else
          MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.全般, 22), _
                          Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
      End If
    End Sub

#Region "表示の更新のメソッド"

    Public Sub RefreshConnectedUpDown()

    End Sub

    '-------------------------------------------------------------------------------
    '　描画要素を更新します
    '
    '　[引　数] なし
    '　[戻り値] なし
    '-------------------------------------------------------------------------------
    Public Sub RefreshElevation()
      ' Outside plan view nothing is updated. With no outdoor units, their elevation above floor
      ' is reset to 0 before each indoor unit refreshes its own elevation.
      If DrawingMode = DrawingModeKeys.平面図 Then
        If OutdoorUnits.Count = 0 Then
          OutdoorUnits.ElevationAboveFloor = 0
        End If
        For Each indoor As IndoorUnit In IndoorUnits
          indoor.RefreshElevation()
        Next
      End If
    End Sub

#End Region '表示の更新のメソッド

  End Class

End Namespace
