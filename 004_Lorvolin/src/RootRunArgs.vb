' Holds the startup settings that the rest of the program reads through Root.RootRunArgs, as the
' splash screen does for PictureTopFolder. The class has no behaviour and is only a set of
' settable properties: file and folder paths, the owning Application and icon, an ObjectCreator
' and PPGDSSdoWrapper, text heights, font settings and limits. Every property has an initializer,
' with empty strings for paths and Nothing for object references, so callers assign only the ones
' they use.
Imports System.Windows.Forms
Imports System.Drawing
Public Class RootRunArgs
    Public Property ParentApplication As Application = Nothing
    Public Property ApplicationIcon As Icon = Nothing
    Public Property ObjectCreator As ObjectCreator = Nothing

    'ルートフォルダは、後で指定可能にする
    Public Property MasterDataBasePath As String = ""
    Public Property MasterDataExcelFilePath As String = ""
    ''' <summary>
    ''' SplashScreen builds its startup image path as this value plus \Startup\ and a file name, so
    ''' an empty value yields a relative path under the working folder.
    ''' </summary>
    Public Property PictureTopFolder As String = ""
    Public Property CADDataTopFolder As String = ""
    Public Property ManualFilePath As String = ""
    Public Property EquipmentListTemplatePath As String = ""
    Public Property Wrapper As PPGDSSdoWrapper = Nothing
    Public Property DefaultFileExtension As String = ""
    Public Property DataSet As String = "Japanese_Lorvolin"
    ''' <summary>
    ''' 5台構成を超える値をいれて、最大管数増やしてほしい
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MaxAddChargeCount As Integer = 5

    ''' <summary>
    ''' 5まで
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MaxSizeUpIndex As Integer = 6
    ''' <summary>
    ''' 5まで
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HRBoxSizeUpIndex As Integer = 6

    Public Property NormalTextBaseHeight As Integer = 18
    Public Property InfomationTextBaseHeight As Integer = 18
    Public Property DebugTextBaseHeight As Integer = 15
    Public Property Drawing_DebugTextBaseHeight As Integer = 150
    Public Property Drawing_InformationTextBaseHeight As Integer = 150
    Public Property StockNumberDefaultPrefix_PAC As String = ""
    Public Property NewSystemBaseName As String = ""
    Public Property InformationFontName As String = ""
    Public Property InformationFontSize As Single = 9
    Public Property IsTrialVersion As Boolean = False
End Class
