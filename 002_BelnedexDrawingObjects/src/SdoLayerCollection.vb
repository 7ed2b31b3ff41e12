' Holds the layers of one page as a keyed collection and keeps a separate working selection that
' the Selected* properties read and write as a group. SelectOfGroupName,
' GetLayerListOfGroupNameOrder or the SelectedItems setter fill that selection. Each Selected*
' getter then reports one shared value, or a fallback when the selected layers disagree, and
' records in PropertyAllMatch whether they agreed. Clear and Remove also update the selection so
' it does not keep the layers they take out. Root and Shapes are read through the owning page.
Imports System.Drawing

<Serializable()> _
Public Class SdoLayerCollection
    Inherits Belnedex.BaseCollections.DataCountKeyCollectionBase(Of SdoLayerCollection, SdoLayer)

    Public Const NoneKey As Integer = -1
    Public Const GeneralKey As Integer = 0

    ''' <summary>
    ''' Owning page, set by the constructor and released on Dispose; Root and Shapes dereference it.
    ''' </summary>
    <NonSerialized()> Protected _page As SdoPage = Nothing
    ''' <summary>
    ''' Working selection shared by the Selected* properties; it is a separate list, so adding to it
    ''' does not add layers to the collection.
    ''' </summary>
    <NonSerialized()> Protected _selectedItems As List(Of SdoLayer) = Nothing
    ''' <summary>
    ''' Result of the most recent Selected* getter: true only when the selection was non-empty and
    ''' every selected layer had the same value.
    ''' </summary>
    <NonSerialized()> Protected _propertyAllMatch As Boolean = False

#Region "初期化および終了処理"

    Public Sub New()
        ' Parameterless form for callers without a page; _page stays Nothing here, and Root and
        ' Shapes read through it.
        MyClass.New(Nothing)
    End Sub
    ''' <summary>
    ''' 新規インスタンスを生成します。
    ''' </summary>
    Public Sub New(ByVal page As SdoPage)
        MyBase.New(0)
        _page = page
        _selectedItems = New List(Of SdoLayer)
    End Sub

    ''' <summary>
    ''' 不要になったインスタンスのリソースの解放処理を行います。
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Runs only while _disposed is false, so a repeated call does not release references or
        ' call the base again.
        If Not Me._disposed Then
            _selectedItems = Nothing
            _page = Nothing
            MyBase.Dispose(disposing)
        End If
    End Sub
#End Region

#Region "プロパティ"


    Public ReadOnly Property Root() As SdoRoot
        Get
            Return _page.Root
        End Get
    End Property


    Public ReadOnly Property Page() As SdoPage
        Get
            Return _page
        End Get
    End Property

    Public ReadOnly Property Shapes() As SdoShapeCollection
        Get
            Return _page.Shapes
        End Get
    End Property
#End Region

#Region "アイテムの生成"

    ''' <summary>
    ''' キーに対応するアイテムを生成します。
    ''' </summary>
    Protected Overrides Function CreateItem(ByVal key As Integer) As Object
        ' Factory override: each layer created for a key gets this collection as its owner.
        Return New SdoLayer(Me, key)
    End Function
    ''' <summary>
    ''' アイテムを全てクリアします。
    ''' </summary>
    Public Overrides Sub Clear()
        ' The selection is emptied first so it does not keep referring to layers the base is about
        ' to clear.
        _selectedItems.Clear()
        MyBase.Clear()
    End Sub
    ''' <summary>
    ''' アイテムを削除します。
    ''' </summary>
    Public Overrides Function Remove(ByVal item As SdoLayer) As Boolean
        ' Dropped from the selection before the base removal, so the Selected* properties stop
        ' touching a layer that has left the collection; List.Remove simply returns false if the
        ' layer was not selected.
        _selectedItems.Remove(item)
        Return MyBase.Remove(item)
    End Function


#End Region

    ''' <summary>
    ''' グループ名の一覧を取得します。
    ''' </summary>
    Public Function GetGroupNames() As List(Of String)
        ' Distinct group names in order of first appearance; for example, layers with groups A, B,
        ' A, C give A, B, C. With no layers the list is empty.
        Dim list As New List(Of String)

        For Each layer As SdoLayer In Me
            If (list.IndexOf(layer.GroupName) < 0) Then
                list.Add(layer.GroupName)
            End If
        Next
        Return list
    End Function

    Public Sub SelectOfGroupName(ByVal groupName As String)
        ' Replaces the current selection rather than adding to it; if no layer has the name, the
        ' selection ends up empty.
        _selectedItems.Clear()

        For Each layer As SdoLayer In Me
            If layer.GroupName = groupName Then
                _selectedItems.Add(layer)
            End If
        Next
    End Sub

    Public Property SelectedItems() As List(Of SdoLayer)
        Get
            ' Returns the live list, so callers that modify it change what the Selected*
            ' properties act on.
            Return _selectedItems
        End Get
        Set(ByVal value As List(Of SdoLayer))
            ' Swaps in another list; Clear, Remove and the Selected* properties then work on that
            ' list.
            _selectedItems = value
        End Set
    End Property

    Public ReadOnly Property PropertyAllMatch() As Boolean
        Get
            ' Only meaningful right after reading one of the Selected* getters, since each getter
            ' overwrites it.
            Return _propertyAllMatch
        End Get
    End Property

    Public Property SelectedVisible() As Boolean
        Get
            ' Pattern shared by every Selected* getter: _propertyAllMatch doubles as a seen-first
            ' flag, the first layer supplies the value, and the first differing layer resets to
            ' the fallback, clears the flag and stops. An empty selection returns the default with
            ' PropertyAllMatch false.
            Dim retBool As Boolean = False

            _propertyAllMatch = False
            For Each l As SdoLayer In _selectedItems
                If Not _propertyAllMatch Then
                    retBool = l.Visible
                    _propertyAllMatch = True
                Else
                    If l.Visible <> retBool Then
                        retBool = False
                        _propertyAllMatch = False
                        Exit For
                    End If
                End If
            Next
            Return retBool
        End Get
        Set(ByVal value As Boolean)
            ' Each setter applies the value to every selected layer; with an empty selection
            ' nothing changes.
            For Each l As SdoLayer In _selectedItems
                l.Visible = value
            Next
        End Set
    End Property

    Public Property SelectedGroupName() As String
        Get
            ' Mixed group names give an empty string, the same as an empty selection, so
            ' PropertyAllMatch is needed to tell them apart.
            Dim retString As String = ""

            _propertyAllMatch = False
            For Each l As SdoLayer In _selectedItems
                If Not _propertyAllMatch Then
                    retString = l.GroupName
                    _propertyAllMatch = True
                Else
                    If l.GroupName <> retString Then
                        retString = ""
                        _propertyAllMatch = False
                        Exit For
                    End If
                End If
            Next
            Return retString
        End Get
        Set(ByVal value As String)
            For Each l As SdoLayer In _selectedItems
                l.GroupName = value
            Next
        End Set
    End Property

    Public Property SelectedFunctionPointsVisible() As Boolean
        Get
            Dim retBool As Boolean = False

            _propertyAllMatch = False
            For Each l As SdoLayer In _selectedItems
                If Not _propertyAllMatch Then
                    retBool = l.FunctionPointsVisible
                    _propertyAllMatch = True
                Else
                    If l.FunctionPointsVisible <> retBool Then
                        retBool = False
                        _propertyAllMatch = False
                        Exit For
                    End If
                End If
            Next
            Return retBool
        End Get
        Set(ByVal value As Boolean)
            For Each l As SdoLayer In _selectedItems
                l.FunctionPointsVisible = value
            Next
        End Set
    End Property

    Public Property SelectedEnabled() As Boolean
        Get
            Dim retBool As Boolean = False

            _propertyAllMatch = False
            For Each l As SdoLayer In _selectedItems
                If Not _propertyAllMatch Then
                    retBool = l.Enabled
                    _propertyAllMatch = True
                Else
                    If l.Enabled <> retBool Then
                        retBool = False
                        _propertyAllMatch = False
                        Exit For
                    End If
                End If
            Next
            Return retBool
        End Get
        Set(ByVal value As Boolean)
            For Each l As SdoLayer In _selectedItems
                l.Enabled = value
            Next
        End Set
    End Property

    Public Property SelectedPointSearch() As Boolean
        Get
            Dim retBool As Boolean = False

            _propertyAllMatch = False
            For Each l As SdoLayer In _selectedItems
                If Not _propertyAllMatch Then
                    retBool = l.PointSearch
                    _propertyAllMatch = True
                Else
                    If l.PointSearch <> retBool Then
                        retBool = False
                        _propertyAllMatch = False
                        Exit For
                    End If
                End If
            Next
            Return retBool
        End Get
        Set(ByVal value As Boolean)
            For Each l As SdoLayer In _selectedItems
                l.PointSearch = value
            Next
        End Set
    End Property

    Public Property SelectedDrawColor() As Color
        Get
            Dim retColor As Color = Color.Empty

            _propertyAllMatch = False
            For Each l As SdoLayer In _selectedItems
                If Not _propertyAllMatch Then
                    retColor = l.DrawColor
                    _propertyAllMatch = True
                Else
                    ' Two colors differ when only one of them counts as empty for
                    ' SdoTools.IsColorEmpty, or when their full ARGB values differ, alpha
                    ' included.
                    If Not SdoTools.IsColorEmpty(retColor) = SdoTools.IsColorEmpty(l.DrawColor) OrElse _
                                                retColor.ToArgb <> l.DrawColor.ToArgb Then
                        retColor = Color.Empty
                        _propertyAllMatch = False
                        Exit For
                    End If
                End If
            Next
            Return retColor
        End Get
        Set(ByVal value As Color)
            For Each l As SdoLayer In _selectedItems
                l.DrawColor = value
            Next
        End Set
    End Property

    Public Property SelectedDrawColorBase() As Color
        Get
            Dim retColor As Color = Color.Empty

            _propertyAllMatch = False
            For Each l As SdoLayer In _selectedItems
                If Not _propertyAllMatch Then
                    retColor = l.DrawColor
                    _propertyAllMatch = True
                Else
                    ' Compares RGB only. Forcing alpha to 255 on both sides makes layers that
                    ' differ only in transparency count as equal, so semi-transparent red and
                    ' opaque red match.
                    If Not SdoTools.IsColorEmpty(retColor) = SdoTools.IsColorEmpty(l.DrawColor) OrElse _
                                                Color.FromArgb(255, retColor).ToArgb <> Color.FromArgb(255, l.DrawColor).ToArgb Then
                        ' Mixed base colors report White rather than Empty. On a match, the first
                        ' layer's color is returned with its own alpha.
                        retColor = Color.White
                        _propertyAllMatch = False
                        Exit For
                    End If
                End If
            Next
            Return retColor
        End Get
        Set(ByVal value As Color)
            For Each l As SdoLayer In _selectedItems
                ' Keeps each layer's own alpha and replaces only RGB, except that a layer whose
                ' ARGB is 0 becomes opaque. For example, alpha 128 and value Blue give
                ' half-transparent blue.
                l.DrawColor = Color.FromArgb(If(l.DrawColor.ToArgb = 0, 255, l.DrawColor.A), value)
            Next
        End Set
    End Property

    Public Property SelectedDrawColorAlpha() As Integer
        Get
            Dim retVal As Integer = 0
            Dim retColor As Color = Color.Empty

            _propertyAllMatch = False
            For Each l As SdoLayer In _selectedItems
                If Not _propertyAllMatch Then
                    retColor = l.DrawColor
                    ' Alpha is compared on its own, so layers with different RGB but equal alpha
                    ' still match.
                    retVal = l.DrawColor.A
                    _propertyAllMatch = True
                Else
                    If Not SdoTools.IsColorEmpty(retColor) = SdoTools.IsColorEmpty(l.DrawColor) OrElse _
                                                 retColor.A <> l.DrawColor.A Then
                        ' Mixed alpha reports 255 (opaque), while an empty selection reports 0.
                        retVal = 255
                        _propertyAllMatch = False
                        Exit For
                    End If
                End If
            Next
            Return retVal
        End Get
        Set(ByVal value As Integer)
            For Each l As SdoLayer In _selectedItems
                ' Keeps each layer's RGB and replaces only alpha; Color.FromArgb throws if value
                ' is outside 0 to 255.
                l.DrawColor = Color.FromArgb(value, l.DrawColor)
            Next
        End Set
    End Property

    Public Property SelectedPrinted() As Boolean
        Get
            Dim retBool As Boolean = False

            _propertyAllMatch = False
            For Each l As SdoLayer In _selectedItems
                If Not _propertyAllMatch Then
                    retBool = l.Printed
                    _propertyAllMatch = True
                Else
                    If l.Printed <> retBool Then
                        retBool = False
                        _propertyAllMatch = False
                        Exit For
                    End If
                End If
            Next
            Return retBool
        End Get
        Set(ByVal value As Boolean)
            For Each l As SdoLayer In _selectedItems
                l.Printed = value
            Next
        End Set
    End Property

    Public Property SelectedBackground() As Boolean
        Get
            Dim retBool As Boolean = False

            _propertyAllMatch = False
            For Each l As SdoLayer In _selectedItems
                If Not _propertyAllMatch Then
                    retBool = l.Background
                    _propertyAllMatch = True
                Else
                    If l.Background <> retBool Then
                        retBool = False
                        _propertyAllMatch = False
                        Exit For
                    End If
                End If
            Next
            Return retBool
        End Get
        Set(ByVal value As Boolean)
            For Each l As SdoLayer In _selectedItems
                l.Background = value
            Next
        End Set
    End Property

    Public Function FirstItemOfGroupName(ByVal groupName As String) As SdoLayer
        Dim retLayer As SdoLayer = Nothing

        ' First match in enumeration order, or Nothing when no layer has the name.
        For Each l As SdoLayer In Me
            If l.GroupName = groupName Then
                retLayer = l
                Exit For
            End If
        Next
        Return retLayer
    End Function

    Public Function LastItemOfGroupName(ByVal groupName As String) As SdoLayer
        Dim retLayer As SdoLayer = Nothing

        ' Walks the indexes from the end so the match nearest the end is found; an empty
        ' collection skips the loop and returns Nothing.
        For ii As Integer = Me.Count - 1 To 0 Step -1
            Dim l As SdoLayer = Me.ItemAt(ii)

            If l.GroupName = groupName Then
                retLayer = l
                Exit For
            End If
        Next
        Return retLayer
    End Function

    Public Function GetLayerListOfGroupNameOrder() As List(Of SdoLayer)
        Dim retList As New List(Of SdoLayer)

        ' Groups come out in order of first appearance, and layers keep their order inside each
        ' group; for example, L1(A), L2(B), L3(A) give L1, L3, L2. Because SelectOfGroupName is
        ' reused, the selection is left holding the last group's layers.
        For Each g As String In GetGroupNames()
            SelectOfGroupName(g)
            For Each l As SdoLayer In _selectedItems
                retList.Add(l)
            Next
        Next
        Return retList
    End Function

    Public Function GetFirstBackgroundLayer() As SdoLayer
        Dim retLayer As SdoLayer = Nothing

        ' First layer flagged as background in enumeration order, or Nothing.
        For Each l As SdoLayer In Me
            If l.Background Then
                retLayer = l
                Exit For
            End If
        Next
        Return retLayer
    End Function

    Public Overloads Function ItemOfText(ByVal text As String, ByVal background As Boolean) As SdoLayer
        Dim retLayer As SdoLayer = Nothing

        For Each l As SdoLayer In Me
            ' Both text and the background flag must match, so a background layer and a normal
            ' layer can share a text and still be looked up separately.
            If l.Text = text AndAlso l.Background = background Then
                retLayer = l
                Exit For
            End If
        Next
        Return retLayer
    End Function

End Class
