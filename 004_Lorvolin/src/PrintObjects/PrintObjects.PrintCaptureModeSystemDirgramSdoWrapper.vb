' Wraps an SdoRoot drawing surface for the capture-mode system diagram and prepares A4 landscape
' pages on it. The constructor creates and configures the shared _sdo, and AddSdoPage makes it the
' owner of each page it creates. InitializeSdoPage sets a page's paper properties first and then
' its layers.
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DocumentObjects.TubingSystem

Namespace PrintObjects

  Friend Class PrintCaptureModeSystemDirgramSdoWrapper
    Inherits SdoWrapperBase

#Region "コンストラクタ"

    Public Sub New(ByVal root As Root)
      MyBase.New(root)

      ' _sdo must exist before RefreshEnvironmentColors runs at the end of this constructor, and
      ' before any AddSdoPage call, because that method passes it to each new page.
      _sdo = New SdoRoot
      _sdo.IsAutoImageAction = True
      _sdo.IsAutoLineTipConnection = False
      _sdo.IsKeybordActionShapeMove = True
      _sdo.AutoScroll = True
      _sdo.MouseWheelZoomRate = 1.6
      _root = root

      Me.RefreshEnvironmentColors()
    End Sub

#End Region

#Region "Public Function"

    '==========================================================================================
    ''' <summary>
    ''' ページの詳細設定
    ''' </summary>
    ''' <param name="sdoPage">対象のページ</param>
    '==========================================================================================
    Public Overrides Sub InitializeSdoPage(ByVal sdoPage As Belnedex.DrawingObjects.SdoPage)
      'ページに初期値を設定する
      sdoPage.PaperOrientation = SdoPaperOrientations.Landscape
      sdoPage.PaperKey = SdoPaperKeys.A4
      sdoPage.PaperScale = 100
      sdoPage.PaperVisible = True
      sdoPage.EnvironmentColors.PaperBorder = System.Drawing.Color.Black
      sdoPage.EnvironmentColors.Paper = System.Drawing.Color.White
      ' The colors are assigned first and then refreshed, and the paper-info event is raised last,
      ' so listeners see the final A4 landscape settings at scale 100.
      sdoPage.RefreshEnvironmentColors()
      sdoPage.OnPaperInfoChanged(System.EventArgs.Empty)

      'レイヤーの初期設定
      InitializeLayers(sdoPage)

    End Sub

    '==========================================================================================
    ''' <summary>
    ''' 新しい用紙の追加
    ''' </summary>
    '==========================================================================================
    Public Overloads Function AddSdoPage(ByVal container As System.Windows.Forms.Control) As SdoPage
      Dim page As New SdoPage(_sdo)
      page.Tag = Nothing
      page.OwnerContainer = container

      page.UndoBuffers.Enabled = False '追加イベント時にUndoBufferにテキストの登録が行われ 
      '以降は登録する必要はない
      TubingSystem.InitializeSdoPage(page, True)

      Return page
    End Function
#End Region

  End Class

End Namespace
