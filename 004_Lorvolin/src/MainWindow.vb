' Declares the main form's share of a designer-generated partial class: the controls it binds with
' WithEvents, constant keys and sizes, document and drawing-wrapper fields, and two window-message
' helpers. Three private message numbers sit in the application range that starts at WM_USER.
' PostMessage delivers such a message by queuing a call to the form's own WndProc through
' BeginInvoke, so it runs on the UI thread after the current handler returns. LockWindowUpdate is
' imported from user32.dll to suspend a window's repainting. The fields declared here are state
' shared with the other parts of the class.
Imports System.ComponentModel
Imports Belnedex.DrawingObjects
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Designer-managed controls. WithEvents lets handler methods bind through Handles clauses, so
    ''' renaming one of these fields breaks every Handles clause that names it. The Friend ones can
    ''' be reached from anywhere in the assembly.
    ''' </summary>
    Friend WithEvents mainMenuStrip As System.Windows.Forms.MenuStrip
    Private WithEvents _brandLogoImagePanel As System.Windows.Forms.Panel
    Private WithEvents _managerModeToolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Private WithEvents _managerModeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _handScrollToolStripButton As ToolStripButton
    Friend WithEvents toolPrintRangeResetMenuItem As ToolStripMenuItem
    Friend WithEvents BTube As ColumnHeader
    Friend WithEvents ShowPowerInformationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents viewHidepowerInformationMenuItem As ToolStripMenuItem
    Friend WithEvents viewShowpowerInformationMenuItem As ToolStripMenuItem
    Private WithEvents _memoryInfoToolStripStatusLabel As ToolStripStatusLabel
    Friend WithEvents mainToolStripProgressBar As ToolStripProgressBar
    Private WithEvents _memoryInfoUpdateTimer As Timer
    Private WithEvents _dummySeparatorToolStripStatusLabel As ToolStripStatusLabel
    Friend WithEvents showOriginToolStripButton As ToolStripButton
    Friend WithEvents helpDownloadHomePageMenuItem As ToolStripMenuItem
    Friend WithEvents debugSelectBaseSizePipe As ToolStripMenuItem
    Private WithEvents _captureModeTextZoomRatioToolStripLabel As ToolStripLabel
    Private WithEvents _captureModeTextZoomRatioToolStripComboBox As ToolStripComboBox
    Private WithEvents _captureModeTextZoomRatioToolStripSeparator As ToolStripSeparator
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents viewCaptureModeTextZoomRatioToolStripMenuItem As ToolStripMenuItem
    Private WithEvents _debugRandomTubingLengthToolStripMenuItem As ToolStripMenuItem
    Private WithEvents _debugClearTubingLengthToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DiamJudgePanel3 As System.Windows.Forms.Panel
    Friend WithEvents AddOilCountLabel3 As System.Windows.Forms.Label
    Friend WithEvents AddOliLabel3 As System.Windows.Forms.Label
    Friend WithEvents FreezeOliLabel3 As System.Windows.Forms.Label
    Private WithEvents _debugWizardToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CapacityErrorContextMenuStrip As ContextMenuStrip
    Friend WithEvents CLearTheRequirementForSensibleCapacityToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SelectIndoorUnitDueToRequiredSensibleCapacityToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SensibleCapacityOfIndoorUnit0kWIsLessThanRequired1kWToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents editAddUsingUnitSelectionWizardMenuItem As ToolStripMenuItem
    Friend WithEvents editAddUsingUnitSelectionWizardToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator16 As ToolStripSeparator
    Friend WithEvents popupDeleteTheCorrespondingPipeMenuItem As ToolStripMenuItem

#Region "Constants Declarations"

    ''' <summary>
    ''' Lookups by these keys are exact string matches, so each value must equal the key under which
    ''' its group or image is registered.
    ''' </summary>
    Private Const _nonActiveDocumentListViewFileGroupKey As String = "fileListViewGroup"
    Private Const _nonActiveDocumentListViewRecentGroupKey As String = "recentListViewGroup"
    Private Const _nonActiveDocumentNewFileImageKey As String = "NewDocument.png"
    Private Const _nonActiveDocumentOpenFileImageKey As String = "Open.png"
    Private Const _nonActiveDocumentRecentFileImageKey As String = "DocumentText.png"
    Private Const _baseWorkingAreaHeight As Integer = 600

#End Region

#Region "Class Variable Declarations"

    'ドキュメントクラスのオーナーウインドウに必要なプロテクトプロパティ（元）
    Protected WithEvents _sdoWrapper As PPGDSSdoWrapper
    '回路図変換用ドキュメントクラス
    Protected _sdoWrapper_Schematic As PPGDSSdoWrapper
    ''' <summary>
    ''' This drawing-capture wrapper is a different type from the PPGDSSdoWrapper fields above. It
    ''' is declared without WithEvents, so no Handles clause can bind to its events.
    ''' </summary>
    Protected _sdoWrapper_DrawingCapture As PPGDSSdoWrapper_Drawing

    Protected _sdoActivePage As Belnedex.DrawingObjects.SdoPage



    '----2012/10/04----

    ''' <summary>
    ''' ルートクラス
    ''' </summary>
    ''' <remarks></remarks>
    Protected WithEvents _root As Root
    ''' <summary>
    ''' コマンドラインから渡されれたPPGDSファイルのパス
    ''' </summary>
    ''' <remarks></remarks>
    Protected _commandLineFilePath As String

    ''' <summary>ドキュメントコレクション</summary>
    Private WithEvents _documents As Lorvolin.DocumentObjects.Documents

    ''' <summary><para>アクティブシステム</para></summary>
    Private WithEvents _activeSystem As Lorvolin.DocumentObjects.TubingSystem

    ''' <summary>
    ''' TreeViewCtrlの選択状態を戻す行われようとしていることを示す
    ''' </summary>
    Private _treeViewRestoreCancel As Boolean

    Private _lastCurrentY As Single

    '最後にエクスポートしたDXFファイルの保存先フォルダ　20141216J

    '作業エリアの高さが規定値より小さい場合
    '20160204J　
    '運転状況表示用リストの高さ
    Private Const _renewalListHeight As Integer = 155
    Private _tempResultC1TabPage2 As C1.Win.C1Command.C1DockingTabPage
    Private _tempBranchC1TabPage2 As C1.Win.C1Command.C1DockingTabPage
    '自動調整モードであることを示すフラグ
    Private _autoAreaExpansionFlag As Boolean
    ''' <summary>
    ''' 帳票ファイル削除時に確認ダイアログでキャンセルされた場合に該当帳票の閉じる処理を中止するためのフラグ
    ''' </summary>
    ''' <remarks></remarks>
    Private _documentCloseValidationCancel As Boolean

    Private _debugInformationDialog As Lorvolin.DialogObjects.DebugInformationForm

#End Region

#Region "Declaration Processing"
    Private _capacityErrorContext As ContextMenuStrip
#End Region

    ''' <summary>
    ''' WM_USER (1024) is the first Windows message number reserved for application use. The next
    ''' two values, 1025 and 1026, are WM_USER+1 and WM_USER+2, so they cannot clash with
    ''' system-defined messages.
    ''' </summary>
    Private Const WM_USER As Integer = 1024
    Private Const WM_RESET_UNDOBUFFERS As Integer = 1025
    Private Const WM_RELEASE_DEBUGINFORMATIONWINDOW As Integer = 1026

    Private _refreshEditMenuWorldPoint As Belnedex.DrawingObjects.SdoPoint

    ''' <summary>
    ''' Posts asynchronously rather than sending: the caller continues at once, and the message is
    ''' handled on a later pass of the message loop. hWnd must belong to a MainWindow, because the
    ''' handle is cast to that type. The result is True in every case.
    ''' </summary>
    Private Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal Msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
        ' Mono has no user32.dll: the message is queued on the window's own message loop instead.
        Dim target As MainWindow = DirectCast(Control.FromHandle(hWnd), MainWindow)
        ' BeginInvoke marshals the call to the thread that owns the form, so a message posted from
        ' a worker thread still reaches WndProc on the UI thread. The message id is narrowed from
        ' UInteger to the Integer that Message.Create expects; for example, 1025 stays 1025.
        target.BeginInvoke(New MethodInvoker(Sub() target.WndProc(Message.Create(hWnd, CInt(Msg), wParam, lParam))))
        Return True
    End Function

    ''' <summary>
    ''' Win32 LockWindowUpdate stops drawing in the given window, and passing IntPtr.Zero unlocks it
    ''' again. Only one window can be locked at a time. SetLastError lets a failed call be examined
    ''' through Marshal.GetLastWin32Error.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="LockWindowUpdate", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function LockWindowUpdate(ByVal ByValhWndLock As IntPtr) As Boolean
    End Function

End Class
