' Loads every .png in each immediate subfolder of a picture folder into a hashtable keyed by the
' lowercased file name without extension, then adds rotated copies of several base part images
' under derived keys. The folder depends on the root object's ApplicationMode, and a
' caller-supplied folder name is used only in 国内 mode. Callers look images up through Contains,
' GetImage or the Images table itself, and GetImage falls back to a resource image for unknown
' keys. Dispose empties and drops the table, after which lookups fail.
Option Strict On
Option Explicit On

Imports System.IO

Public Class ImageManager
    Implements IDisposable

    ''' <summary>
    ''' Keys are strings and values are Image objects. Images hands out this same table, so entries
    ''' that callers add are visible to GetImage.
    ''' </summary>
    Private _images As Hashtable = Nothing
    Public ReadOnly Property Images() As Hashtable
        Get
            Return _images
        End Get
    End Property

    Public Sub New(ByVal root As Root, Optional ByVal pictureFolderName As String = "")
        _images = New Hashtable
        ' For a mode that neither Case matches, the folder stays empty, and
        ' Directory.GetDirectories throws ArgumentException for an empty path.
        Dim imageFolder As String = ""
        Select Case root.ApplicationMode
            Case Root.ApplicationModeKeys.国内
                imageFolder = If(pictureFolderName.Length > 0, pictureFolderName, Application.StartupPath & "\Pictures")
            Case Root.ApplicationModeKeys.海外版
                imageFolder = Application.StartupPath & "\Pictures"
        End Select

        ' Only subfolders are scanned, so png files placed directly in imageFolder are not loaded.
        Dim loadedImage As Image = Nothing
        'Pictures以下のフォルダに含まれる全ての png ファイルをキーと共にHashTableに登録する
        For Each subFolder As String In Directory.GetDirectories(imageFolder)
            ' フォルダに含まれる全ての png ファイルをキーと共にHashTableに登録する
            For Each FileName As String In Directory.GetFiles(subFolder)
                ' ToLower makes the extension match case-insensitive, so Pipe.PNG is loaded under
                ' the key pipe.
                If Path.GetExtension(FileName).ToLower = ".png" Then
                    Try
                        loadedImage = Image.FromFile(FileName.Replace("\"c, Path.DirectorySeparatorChar))
                        loadedImage.Tag = Path.GetFileNameWithoutExtension(FileName).ToLower
                        ' Hashtable.Add throws on a duplicate key, for example the same file name
                        ' in two subfolders. The Catch then reports the second file, and the first
                        ' image stays registered.
                        _images.Add(
                            Path.GetFileNameWithoutExtension(FileName).ToLower,
                            loadedImage
                        )
                    Catch ex As Exception
                        ' A file that fails to load only produces a warning dialog, and loading
                        ' continues with the next file.
                        MessageBox.Show(FileName & vbCrLf & ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End Try
                End If
            Next
        Next
        Dim rotate As Image = Nothing

        '配管系統図の画像回転用の共通部品リソースです。
        '※分岐画像の回転
        Dim mainImage As Image = DirectCast(_images("branch_left"), Image)
        ' Cloning leaves the base image unrotated. RotateFlip turns clockwise, so the left-facing
        ' base becomes top at 90 degrees, right at 180 and bottom at 270, and the same pattern
        ' repeats for each part below.
        rotate = DirectCast(mainImage.Clone, Image)
        rotate.RotateFlip(RotateFlipType.Rotate90FlipNone)
        Me._images.Add("branch_top", rotate)
        ' The Tag is set to the new key, matching what the file loop sets on loaded images.
        DirectCast(Me._images("branch_top"), Image).Tag = "branch_top"
        rotate = DirectCast(mainImage.Clone, Image)
        rotate.RotateFlip(RotateFlipType.Rotate180FlipNone)
        Me._images.Add("branch_right", rotate)
        DirectCast(Me._images("branch_right"), Image).Tag = "branch_right"
        rotate = DirectCast(mainImage.Clone, Image)
        rotate.RotateFlip(RotateFlipType.Rotate270FlipNone)
        Me._images.Add("branch_bottom", rotate)
        DirectCast(Me._images("branch_bottom"), Image).Tag = "branch_bottom"

        '※丁字画像の回転
        mainImage = DirectCast(_images("tees_left"), Image)
        rotate = DirectCast(mainImage.Clone, Image)
        rotate.RotateFlip(RotateFlipType.Rotate90FlipNone)
        Me._images.Add("tees_top", rotate)
        DirectCast(Me._images("tees_top"), Image).Tag = "tees_top"
        rotate = DirectCast(mainImage.Clone, Image)
        rotate.RotateFlip(RotateFlipType.Rotate180FlipNone)
        Me._images.Add("tees_right", rotate)
        DirectCast(Me._images("tees_right"), Image).Tag = "tees_right"
        rotate = DirectCast(mainImage.Clone, Image)
        rotate.RotateFlip(RotateFlipType.Rotate270FlipNone)
        Me._images.Add("tees_bottom", rotate)
        DirectCast(Me._images("tees_bottom"), Image).Tag = "tees_bottom"

        '※連結ティー画像の回転 
        mainImage = DirectCast(_images("triple_left"), Image)
        rotate = DirectCast(mainImage.Clone, Image)
        rotate.RotateFlip(RotateFlipType.Rotate90FlipNone)
        Me._images.Add("triple_top", rotate)
        DirectCast(Me._images("triple_top"), Image).Tag = "triple_top"
        rotate = DirectCast(mainImage.Clone, Image)
        rotate.RotateFlip(RotateFlipType.Rotate180FlipNone)
        Me._images.Add("triple_right", rotate)
        DirectCast(Me._images("triple_right"), Image).Tag = "triple_right"
        rotate = DirectCast(mainImage.Clone, Image)
        rotate.RotateFlip(RotateFlipType.Rotate270FlipNone)
        Me._images.Add("triple_bottom", rotate)
        DirectCast(Me._images("triple_bottom"), Image).Tag = "triple_bottom"

        '※レジューサー画像の回転
        mainImage = DirectCast(_images("reducer_left"), Image)
        rotate = DirectCast(mainImage.Clone, Image)
        rotate.RotateFlip(RotateFlipType.Rotate90FlipNone)
        Me._images.Add("reducer_top", rotate)
        DirectCast(Me._images("reducer_top"), Image).Tag = "reducer_top"
        rotate = DirectCast(mainImage.Clone, Image)
        rotate.RotateFlip(RotateFlipType.Rotate180FlipNone)
        Me._images.Add("reducer_right", rotate)
        DirectCast(Me._images("reducer_right"), Image).Tag = "reducer_right"
        rotate = DirectCast(mainImage.Clone, Image)
        rotate.RotateFlip(RotateFlipType.Rotate270FlipNone)
        Me._images.Add("reducer_bottom", rotate)
        DirectCast(Me._images("reducer_bottom"), Image).Tag = "reducer_bottom"

        '元々無かったすべてのパーツ用の回転画像を準備する【No133】
        If root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            ' cleanless_pipingkit_left gets no Tag assignment here, unlike the other rotated
            ' entries.
            rotate = DirectCast(DirectCast(Me._images("cleanless_pipingkit"), Image).Clone, Image)
            rotate.RotateFlip(RotateFlipType.Rotate90FlipNone)
            Me._images.Add("cleanless_pipingkit_left", rotate)
            rotate = DirectCast(DirectCast(Me._images("safety_shutoff_valve_kit"), Image).Clone, Image)
            rotate.RotateFlip(RotateFlipType.Rotate270FlipNone)
            Me._images.Add("safety_shutoff_valve_kit_Horizontal", rotate)
            DirectCast(Me._images("safety_shutoff_valve_kit_Horizontal"), Image).Tag = "safety_shutoff_valve_kit_Horizontal"
            rotate = DirectCast(DirectCast(Me._images("safety_shutoff_valve_kit_dual"), Image).Clone, Image)
            rotate.RotateFlip(RotateFlipType.Rotate270FlipNone)
            Me._images.Add("safety_shutoff_valve_kit_dual_Horizontal", rotate)
            DirectCast(Me._images("safety_shutoff_valve_kit_dual_Horizontal"), Image).Tag = "safety_shutoff_valve_kit_dual_Horizontal"
        End If
        ' Each hrbox base image is turned 180 degrees to produce its up variant.
        If root.HRBoxSupported Then
            rotate = DirectCast(DirectCast(Me._images("hrbox_4port"), Image).Clone, Image)
            rotate.RotateFlip(RotateFlipType.Rotate180FlipNone)
            Me._images.Add("hrbox_4portup", rotate)
            rotate = DirectCast(DirectCast(Me._images("hrbox_6port"), Image).Clone, Image)
            rotate.RotateFlip(RotateFlipType.Rotate180FlipNone)
            Me._images.Add("hrbox_6portup", rotate)
            rotate = DirectCast(DirectCast(Me._images("hrbox_8port"), Image).Clone, Image)
            rotate.RotateFlip(RotateFlipType.Rotate180FlipNone)
            Me._images.Add("hrbox_8portup", rotate)
            rotate = DirectCast(DirectCast(Me._images("hrbox_4x2port"), Image).Clone, Image)
            rotate.RotateFlip(RotateFlipType.Rotate180FlipNone)
            Me._images.Add("hrbox_4x2portup", rotate)
            rotate = DirectCast(DirectCast(Me._images("hrbox_4x2porthalfup"), Image).Clone, Image)
            ' Rotate180FlipX is a 180-degree turn plus a horizontal flip, which together amount to
            ' a vertical flip alone.
            rotate.RotateFlip(RotateFlipType.Rotate180FlipX)
            Me._images.Add("hrbox_4x2porthalfupleft", rotate)
        End If
    End Sub

    ''' <summary>
    ''' This is an exact, case-sensitive key match, and keys derived from file names are lowercase.
    ''' </summary>
    Public Function Contains(ByVal imageName As String) As Boolean
        Return (_images.Contains(imageName))
    End Function

    '指定された名前をもつイメージファイル(Image)を返す（存在しない場合はエラーアイコンを返す）
    Public Function GetImage(ByVal imageName As String) As Image
        If _images.Contains(imageName) Then
            Return DirectCast(_images(imageName), Image)
        Else
            ' An unknown name yields the exclamation resource rather than Nothing, so drawing code
            ' always receives an image.
            Return My.Resources.exclamation
        End If
    End Function

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' 重複する呼び出しを検出するには

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ' After this, Images returns Nothing, and Contains or GetImage throw
                ' NullReferenceException if called.
                _images.Clear()
                _images = Nothing
            End If
        End If
        ' The flag is set even when disposing is False, so any later call does nothing.
        disposedValue = True
    End Sub

    ' このコードは、破棄可能なパターンを正しく実装できるように Visual Basic によって追加されました。
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(ByVal disposing As Boolean) に記述します。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
