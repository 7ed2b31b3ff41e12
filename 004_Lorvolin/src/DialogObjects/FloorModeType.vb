Option Strict On
Option Explicit On
Imports System
Namespace DialogObjects
''' <summary>
''' フロアモードを定義する列挙体.
''' </summary>
''' <remarks></remarks>
Public Enum FloorModeType
    ''' <summary>単数フロア.</summary>
    Simple

    ''' <summary>複数フロア.</summary>
    Multiple
End Enum
End Namespace
