Option Strict On
Option Explicit On
''' <summary>
''' System is -1, so an unset field holding 0 reads as BackgroundPicture.
''' </summary>
Public Enum LayerOwnerDatas
    System = -1
    ''' <summary>
    ''' 背景画像です。
    ''' </summary>
    BackgroundPicture = 0
    ''' <summary>
    ''' CAD 図面です。
    ''' </summary>
    BackgroundCAD = 1
End Enum
