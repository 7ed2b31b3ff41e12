Option Strict Off
Option Explicit On

Imports Lorvolin.SiSdInterface
Imports Belnedex.DrawingObjects
Imports Belnedex.CadDrawing

Imports Lorvolin.Utility
Imports Lorvolin.PasteUtility
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports Lorvolin.LocationSearch
Imports Lorvolin.LocationTuning
Imports C1.Win.C1FlexGrid


Imports System.Reflection.Pointer
Imports Talvato.Common.Other
Imports Belnedex.BaseCollections

Partial Public Class PPGDSSdoWrapper
    Inherits SdoWrapperBase

End Class
