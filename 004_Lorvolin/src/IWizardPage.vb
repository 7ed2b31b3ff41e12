Option Strict On
Option Explicit On
Imports System.Windows.Forms

''' <summary>
''' RefreshNavigationButtonEnabled carries no arguments, so handlers must query CanLeave and
''' CanFinish again to learn the new button states. ContentPanel is the Windows Forms panel shown
''' for this page.
''' </summary>
Public Interface IWizardPage

    ''' <summary>
    ''' 戻るボタンを押下時に前のページへ戻る処理を行います。
    ''' </summary>
    Sub BackPage()
    ''' <summary>
    ''' フォーカスを移すことができるか確認します。
    ''' </summary>
    ''' <returns>フォーカスを移すことができる場合、true。</returns>
    Function CanLeave() As Boolean

    ''' <summary>
    ''' 完了ボタンを押下することができるか確認します。
    ''' </summary>
    ''' <returns>完了ボタンを押下することができる場合 true。</returns>
    Function CanFinish() As Boolean

    ''' <summary>
    ''' 次のページに移るためにコミット処理を行います。
    ''' </summary>
    ''' <returns>正常にコミットが完了した場合 true。</returns>
    Function LeavePage() As Boolean

    ''' <summary>
    ''' ページに最初に入るとき各コントロールの初期化を行います。
    ''' </summary>
    Sub InitializePage()

    ''' <summary>
    ''' ナビゲートの進む戻るボタンの Enabled の状態を更新します。
    ''' </summary>
    Event RefreshNavigationButtonEnabled()

    ''' <summary>
    ''' ページに表示するコンテントパネルを返します。
    ''' </summary>
    ReadOnly Property ContentPanel() As Panel

End Interface
