' Text comments on a tubing system drawing. Each Comment holds a text shape, a status and an
' optional owner object, and Comments is the keyed collection that creates them. The shape sits on
' the tubing system page in 系統図 mode and on the comment's floor page otherwise. The owner is
' stored as an object type key plus the owner's key and resolved against the tubing system's
' collections on load, so those collections must be filled first. Tube owners also receive the
' comment in a text slot chosen by status.
Imports System.Xml
Imports Lorvolin.Utilitys

Namespace DocumentObjects

    <Serializable()>
    Public Class Comment
        Inherits SpgDocumentCountKeyObjectItemBase(Of Comments, Comment)

        ''' <summary>
        ''' Binary serialization skips the shape and the owner, so both are Nothing after
        ''' deserialization until LoadXml or Import sets them.
        ''' </summary>
        <NonSerialized()>
        Private _shape As Belnedex.DrawingObjects.SdoTextShape = Nothing

        <NonSerialized()>
        Private _ownerObject As Object = Nothing

        Private _status As CommentStatusKeys = CommentStatusKeys.Normal


        Public Sub New(ByVal ownerCollection As Comments, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
            _status = CommentStatusKeys.Normal
        End Sub

        ''' <summary>
        ''' Copies the status but not the owner. With shapeImport set, a new shape is created only
        ''' if none exists; an existing one is reused and overwritten from item.Shape. Outside 系統図
        ''' mode the shape goes on Floor.Page before _floor is copied from item at the end, so this
        ''' comment's own floor must already be set.
        ''' </summary>
        Public Sub Import(ByVal item As Comment, ByVal shapeImport As Boolean)

            MyBase.Import(item)
            _status = item.Status
            If shapeImport Then
                If _shape Is Nothing Then
                    ' In 系統図 mode the shape goes on the tubing system page, otherwise on a floor
                    ' page.
                    If _ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.系統図 Then
                        _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddText(item.Shape.Pin.X, item.Shape.Pin.Y, "", -1)
                    Else
                        _shape = Floor.Page.Shapes.AddText(item.Shape.Pin.X, item.Shape.Pin.Y, "", -1)
                    End If
                End If
                _shape.Import(item.Shape)
                _shape.Refresh()
                _shape.Tag = Me
            End If
            _floor = item.Floor
        End Sub

        Public Property OwnerObject As Object
            Get
                Return _ownerObject
            End Get
            Set(ByVal value As Object)
                _ownerObject = value
            End Set
        End Property

        Public Property Shape As Belnedex.DrawingObjects.SdoTextShape
            Get
                Return _shape
            End Get
            Set(ByVal value As Belnedex.DrawingObjects.SdoTextShape)
                _shape = value
            End Set
        End Property

        Public Property Status As CommentStatusKeys
            Get
                Return _status
            End Get
            Set(ByVal value As CommentStatusKeys)
                _status = value
            End Set
        End Property

        Public Overrides Sub LoadXml(ByVal parent As XmlElement)

            MyBase.LoadXml(parent)

            ' Status is read first because the tube case below uses it to choose the tube's text
            ' slot.
            _status = ConvertValue.ToInt(XmlTools.GetValue(parent, "CommentStatusKey"))

            ' The owner is reset, then restored only when both keys are present and the key exists
            ' in the matching collection. 印刷範囲指定 and unlisted types leave it Nothing.
            _ownerObject = Nothing
            Dim val As String = XmlTools.GetValue(parent, "OwnerObjectTypeKey")
            Dim ownerType As ObjectTypeKeys = ObjectTypeKeys.None
            If 0 < val.Length Then
                ownerType = CType(CInt(val), ObjectTypeKeys)
                val = XmlTools.GetValue(parent, "OwnerObjectKey")
                If 0 < val.Length Then
                    Dim ownerKey As Integer = CInt(val)
                    Select Case ownerType
                        Case ObjectTypeKeys.印刷範囲指定

                        Case ObjectTypeKeys.室外機
                            If Me._ownerCollection.TubingSystem.OutdoorUnits.Contains(ownerKey) Then
                                _ownerObject = Me._ownerCollection.TubingSystem.OutdoorUnits(ownerKey)
                            End If
                        Case ObjectTypeKeys.氷蓄熱ユニット
                            If Me._ownerCollection.TubingSystem.IceThermalStorageUnits.Contains(ownerKey) Then
                                _ownerObject = Me._ownerCollection.TubingSystem.IceThermalStorageUnits(ownerKey)
                            End If
                        Case ObjectTypeKeys.室内機
                            If Me._ownerCollection.TubingSystem.IndoorUnits.Contains(ownerKey) Then
                                _ownerObject = Me._ownerCollection.TubingSystem.IndoorUnits(ownerKey)
                            End If
                        Case ObjectTypeKeys.配管
                            If Me._ownerCollection.TubingSystem.Tubes.Contains(ownerKey) Then
                                _ownerObject = Me._ownerCollection.TubingSystem.Tubes(ownerKey)
                                ' Each status names the tube property that receives this comment;
                                ' any other status, such as Normal, falls back to SizeText.
                                Select Case Me.Status
                                    Case CommentStatusKeys.Tube_LengthText
                                        DirectCast(_ownerObject, Tube).SizeText = Me
                                    Case CommentStatusKeys.Tube_RenewalGaz
                                        DirectCast(_ownerObject, Tube).GazSizeText = Me
                                    Case CommentStatusKeys.Tube_RenewalLiquid
                                        DirectCast(_ownerObject, Tube).LiquidSizeText = Me
                                    Case CommentStatusKeys.Tube_RenewalDischarge
                                        DirectCast(_ownerObject, Tube).DischargeText = Me
                                    Case Else
                                        DirectCast(_ownerObject, Tube).SizeText = Me
                                End Select
                            End If
                        Case ObjectTypeKeys.ライザー
                            If Me._ownerCollection.TubingSystem.Risers.Contains(ownerKey) Then
                                _ownerObject = Me._ownerCollection.TubingSystem.Risers(ownerKey)
                            End If
                        Case ObjectTypeKeys.コントローラアダプタ
                            If Me._ownerCollection.TubingSystem.ControllerAdaptors.Contains(ownerKey) Then
                                _ownerObject = Me._ownerCollection.TubingSystem.ControllerAdaptors(ownerKey)
                            End If
                        Case ObjectTypeKeys.分岐菅
                            If Me._ownerCollection.TubingSystem.Branches.Contains(ownerKey) Then
                                _ownerObject = Me._ownerCollection.TubingSystem.Branches(ownerKey)
                            End If
                        Case ObjectTypeKeys.立上り立下がり
                            If Me._ownerCollection.TubingSystem.UpDowns.Contains(ownerKey) Then
                                _ownerObject = Me._ownerCollection.TubingSystem.UpDowns(ownerKey)
                            End If
                        Case Else
                    End Select
                End If
            End If
            ' A TS_Name comment registers itself as the tubing system's name comment.
            If _status = CommentStatusKeys.TS_Name Then
                OwnerCollection.TubingSystem.NameComment = Me
            End If

            If (Not IsNothing(parent("Shape"))) Then

                ' In 系統図 mode the Shape element goes on the tubing system page whatever the floor
                ' is.
                If (Me._ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.系統図) Then

                    _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent("Shape"), Nothing)
                    _shape.Tag = Me

                Else

                    ' Outside 系統図 mode, _floor and its Page must already be set here; otherwise
                    ' the Shape element is ignored and _shape is left unchanged.
                    If (Not Me._floor Is Nothing AndAlso (Not Me._floor.Page Is Nothing)) Then
                        _shape = Me._floor.Page.Shapes.Add(parent("Shape"), Nothing)
                        _shape.Tag = Me
                    End If

                End If

            End If

        End Sub

        Public Overrides Sub AppendXml(ByVal parent As XmlElement)

            MyBase.AppendXml(parent)

            XmlTools.AppendValue(parent, "CommentStatusKey", CInt(_status).ToString())

            ' The type key is written for any owner, but OwnerObjectKey only for the listed types.
            ' A 印刷範囲指定 owner is saved with no key, and LoadXml reads it back as no owner.
            If (Not _ownerObject Is Nothing) Then
                Dim ownerType As ObjectTypeKeys = PpgGlobalModule.GetObjectType(_ownerObject)
                XmlTools.AppendValue(parent, "OwnerObjectTypeKey", CInt(ownerType).ToString)
                Select Case ownerType

                    Case ObjectTypeKeys.印刷範囲指定

                    Case ObjectTypeKeys.室外機
                        XmlTools.AppendValue(parent, "OwnerObjectKey", DirectCast(_ownerObject, OutdoorUnit).Key.ToString)
                    Case ObjectTypeKeys.氷蓄熱ユニット
                        XmlTools.AppendValue(parent, "OwnerObjectKey", DirectCast(_ownerObject, IceThermalStorageUnit).Key.ToString)
                    Case ObjectTypeKeys.室内機
                        XmlTools.AppendValue(parent, "OwnerObjectKey", DirectCast(_ownerObject, IndoorUnit).Key.ToString)
                    Case ObjectTypeKeys.配管
                        XmlTools.AppendValue(parent, "OwnerObjectKey", DirectCast(_ownerObject, Tube).Key.ToString)
                    Case ObjectTypeKeys.ライザー
                        XmlTools.AppendValue(parent, "OwnerObjectKey", DirectCast(_ownerObject, Riser).Key.ToString)
                    Case ObjectTypeKeys.コントローラアダプタ
                        XmlTools.AppendValue(parent, "OwnerObjectKey", DirectCast(_ownerObject, ControllerAdaptor).Key.ToString)
                    Case ObjectTypeKeys.分岐菅
                        XmlTools.AppendValue(parent, "OwnerObjectKey", DirectCast(_ownerObject, Branch).Key.ToString)
                    Case ObjectTypeKeys.立上り立下がり
                        XmlTools.AppendValue(parent, "OwnerObjectKey", DirectCast(_ownerObject, UpDown).Key.ToString)
                    Case Else

                End Select
            End If
            If Not _shape Is Nothing Then
                Dim el As XmlElement = XmlTools.AppendElement(parent, "Shape")
                _shape.AppendXml(el)
            End If

        End Sub

    End Class

    <Serializable()>
    Public Class Comments
        Inherits SpgDocumentCountKeyCollectionBase(Of Comments, Comment)

        Public Sub New(ByVal document As Document, ByVal ts As TubingSystem)

            MyBase.New(document, ts)

            ' Tags the collection with the text object type.
            _objectType = ObjectTypeKeys.テキスト

        End Sub

        Protected Overrides Function CreateItem(ByVal key As Integer) As Object

            Return New Comment(Me, key)

        End Function

        ''' <summary>
        ''' After the base add, in 平面図 mode the comment's floor becomes fl, or the active floor when
        ''' fl is omitted. In other modes the floor is left as it was.
        ''' </summary>
        Protected Overloads Sub Add(ByVal item As Comment, Optional ByVal fl As Floor = Nothing)
            MyBase.Add(item)

            If TubingSystem.DrawingMode = DrawingModeKeys.平面図 Then
                If fl Is Nothing Then
                    item.Floor = TubingSystem.ActiveFloor
                Else
                    item.Floor = fl
                End If
            End If
        End Sub

    End Class

End Namespace
