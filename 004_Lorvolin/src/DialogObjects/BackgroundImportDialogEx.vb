' Holds the fields of one part of a Windows Forms dialog class: toolbar buttons wired for event
' handling, per-dialog page and grid state, and Shared values common to every dialog instance.
Imports Belnedex.DrawingObjects
Imports Belnedex.CadDrawing.CadPageConverter
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports System.ComponentModel

Namespace DialogObjects
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Public Class BackgroundImportDialogEx
        Inherits System.Windows.Forms.Form

        'Windows フォーム デザイナーで必要です。
        Private components As System.ComponentModel.IContainer

        ''' <summary>
        ''' WithEvents lets methods attach to this button's events with Handles clauses, and
        ''' reassigning the field moves those handlers to the new button.
        ''' </summary>
        Friend WithEvents _rotateRightToolStripButton As System.Windows.Forms.ToolStripButton
        Friend WithEvents _rotateAngleToolStripButton As System.Windows.Forms.ToolStripButton

#Region "private vars"

#Region "unique"
        Private _saveSize As Size
        Private _sourceSdoPage As SdoPage
        Private _sdoRoot As SdoRoot
        ''' <summary>
        ''' Declared without New, so it stays Nothing until assigned.
        ''' </summary>
        Private _commandToolStripItems As List(Of ToolStripItem)

        ''' <summary>
        ''' Shared and filled once by its collection initializer, so every dialog reads the same six
        ''' entity types.
        ''' </summary>
        Private Shared EntityTypes As New List(Of TeighaEntityTypes) From {
            TeighaEntityTypes.Arc, TeighaEntityTypes.Line, TeighaEntityTypes.Text, TeighaEntityTypes.MText, TeighaEntityTypes.Polyline2, TeighaEntityTypes.Polyline3
        }

        '背景配置機能用変数

        'shared
        Private Shared _historyBackgroundAdjustValues As New List(Of BackgroundAdjustValue)


        '個別ファイル初期フォルダ記憶用
        Private Shared _fileInitialDirectory As String = Nothing
#End Region

#Region "GridControl"
        Private _controlConfigKeyName As String
        Private _flexGridInitialize As FlexGridInitialize
        Private _editableCs As CellStyle
        Private _notEditableCs As CellStyle

#End Region

#End Region

    End Class
End Namespace
