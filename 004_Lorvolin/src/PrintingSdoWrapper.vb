Imports Belnedex.DrawingObjects

''' <summary>
''' Owns the SdoRoot on which a system diagram print item is laid out. The paper is the print
''' item's square of BlockCount blocks of 200 units.
''' </summary>
Public Class PrintingSdoWrapper
    Inherits SdoWrapperBase

    Private _printItem As DocumentObjects.SystemDiaglamPrintItem = Nothing

    Public Sub New(ByVal root As Root, ByVal printItem As DocumentObjects.SystemDiaglamPrintItem)
        MyBase.New(root)
        _printItem = printItem
    End Sub

    ''' <summary>The paper of a printed or exported diagram, without the screen's grid lines.</summary>
    Protected Overrides Sub InitializeSdoPageBackGround(ByVal page As SdoPage)
        page.PaperOriginalSize = New System.Drawing.Size(200 * _printItem.BlockCount, 200 * _printItem.BlockCount)
    End Sub

End Class
