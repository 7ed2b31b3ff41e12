Imports Belnedex.DrawingObjects

''' <summary>
''' Turns the shapes selected on the page about their own pins, clockwise by the angle the user
''' enters. The subclasses turn by a fixed quarter turn.
''' </summary>
Public Class RotationShapesCommand
    Inherits CommandBase
    ''' <summary>
    ''' Stays Nothing after the two-argument constructor, which keeps Enabled False; Rotate uses it
    ''' without a check.
    ''' </summary>
    Protected _page As SdoPage = Nothing

    Public Sub New(ByVal root As Root, ByVal image As Image)
        MyBase.New(root, image)
    End Sub
    Public Sub New(ByVal root As Root, ByVal page As SdoPage, ByVal image As Image)
        MyBase.New(root, image)
        _page = page
    End Sub

    Public Overrides ReadOnly Property Text() As String
        Get
            ' The caption is entry 40 under this resource key; the right and left quarter-turn
            ' commands use entries 42 and 41 under the same key.
            Return _root.TextManager.GetText(Lorvolin.TextResourceKeys.画面_背景図のインポート, 40)
        End Get
    End Property

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' The command is available only with a page and at least one selected shape.
            Return _page IsNot Nothing AndAlso _page.Selection.Count > 0
        End Get
    End Property

    Public Overrides Sub Click()
        ' If the dialog is cancelled, no shape changes; the dialog is disposed either way once it
        ' closes.
        Dim dialog As New DialogObjects.AngleInputDialog(_root)
        If dialog.ShowDialog() = DialogResult.OK Then
            Me.Rotate(dialog.Angle)
        End If
        dialog.Dispose()
    End Sub

    ''' <summary>Adds angle (degrees, clockwise) to every selected shape and redraws.</summary>
    Protected Sub Rotate(ByVal angle As Double)
        For i As Integer = 0 To _page.Selection.Count - 1
            Dim shape As SdoShape = _page.Selection.Item(i)
            ' The angle is added to the shape's current angle rather than replacing it, so turns
            ' add up: a shape at 30 turned by the right quarter turn ends at 120.
            shape.Angle += angle
            shape.Refresh()
        Next
        ' Each shape is refreshed inside the loop, and the page is drawn only once, after all of
        ' them have turned.
        _page.Draw()
    End Sub
End Class

''' <summary>右に90度回転</summary>
Public Class RotationR90Shapes
    Inherits RotationShapesCommand
    Public Sub New(ByVal root As Root, ByVal page As SdoPage, ByVal image As Image)
        MyBase.New(root, page, image)
    End Sub

    Public Overrides ReadOnly Property Text() As String
        Get
            Return _root.TextManager.GetText(Lorvolin.TextResourceKeys.画面_背景図のインポート, 42)
        End Get
    End Property

    Public Overrides Sub Click()
        ' This is a positive angle, which Rotate treats as clockwise.
        Me.Rotate(90.0R)
    End Sub
End Class

''' <summary>左に90度回転</summary>
Public Class RotationL90Shapes
    Inherits RotationShapesCommand
    Public Sub New(ByVal root As Root, ByVal page As SdoPage, ByVal image As Image)
        MyBase.New(root, page, image)
    End Sub

    Public Overrides ReadOnly Property Text() As String
        Get
            Return _root.TextManager.GetText(Lorvolin.TextResourceKeys.画面_背景図のインポート, 41)
        End Get
    End Property

    Public Overrides Sub Click()
        ' A negative angle turns the shapes counter-clockwise, so a shape at 30 ends at -60.
        Me.Rotate(-90.0R)
    End Sub
End Class
