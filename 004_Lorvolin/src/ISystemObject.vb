Option Strict On
Option Explicit On

''' <summary>
''' InItems and OutItems are untyped ArrayLists, so callers must cast each element themselves.
''' </summary>
Public Interface ISystemObject

    ''' <summary>
    ''' オブジェクトのキーを取得します。
    ''' </summary>
    ReadOnly Property Key As Integer

    ''' <summary>
    ''' オブジェクトの種別を取得します。
    ''' </summary>
    ReadOnly Property ObjectType As Lorvolin.PpgGlobalModule.ObjectTypeKeys

    ''' <summary>
    ''' 接続先オブジェクトをすべて取得します。
    ''' </summary>
    ReadOnly Property InItems As ArrayList

    ''' <summary>
    ''' 接続先オブジェクトをすべて取得します。
    ''' </summary>
    ReadOnly Property OutItems As ArrayList

End Interface
