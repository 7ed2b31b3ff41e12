' Holds a tubing system's risers under integer keys, and the base class creates the items through
' CreateItem. RefreshRiserStates splits the risers into groups joined by their ConnectedRiser
' links. In each group it marks the riser on the lowest floor index as upper, the one on the
' highest as lower and any others as intermediate. It then gives the group a number, rebuilds each
' symbol for its new state and names the riser from the system's base name.
Namespace DocumentObjects
    <Serializable()>
    Public Class Risers
        Inherits SpgDocumentCountKeyCollectionBase(Of Risers, Riser)

#Region "コンストラクタ"

        Sub New(ByVal document As Document, ts As TubingSystem)
            MyBase.New(document, ts)
            _objectType = PpgGlobalModule.ObjectTypeKeys.ライザー
        End Sub

#End Region

        ''' <summary>
        ''' Factory used by the base collection whenever it needs a new riser for a key.
        ''' </summary>
        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return New Riser(Me, key)
        End Function

        '''<summary>全ライザー配置状態の再設定</summary>
        Public Sub RefreshRiserStates()
            ' A separate work list lets risers be removed as they are grouped without changing the
            ' collection being enumerated.
            Dim l As New List(Of Riser)
            For Each r In Me
                l.Add(CType(r, Riser))
            Next

            ' Numbers start at 1 on every refresh and follow the collection's enumeration order,
            ' so they can change between calls.
            Dim groupNumber As Integer = 0
            While l.Count > 0
                groupNumber += 1
                Dim d As New Dictionary(Of Integer, Riser)
                d.Add(l(0).Key, l(0))
                l.RemoveAt(0)
                ' Membership is gathered in sweeps until a sweep adds no riser. A riser joins when its ConnectedRiser key
                ' is already in the group, so every riser needs a non-Nothing ConnectedRiser.
                Dim added As Boolean = True
                Do While added
                    added = False
                    Dim c As Integer = 0
                    While c <= l.Count - 1
                        If d.ContainsKey(l(c).ConnectedRiser.Key) Then
                            d.Add(l(c).Key, l(c))
                            ' After a removal c is not advanced, because the next riser has moved
                            ' into slot c.
                            l.RemoveAt(c)
                            added = True
                        Else
                            c += 1
                        End If
                    End While
                Loop

                '上階同士、下階同士
                Dim minOrderRiser As Riser = Nothing
                ' Strict comparisons keep the first riser found on a tied index. A one-riser group
                ' has the same riser as both min and max, so the first branch below makes it 上階.
                Dim maxOrderRiser As Riser = Nothing
                Dim minOrder As Integer = Integer.MaxValue
                Dim maxOrder As Integer = Integer.MinValue
                For Each r1 As Riser In d.Values
                    Dim order As Integer = _document.Floors.GetFloorIndex(r1.Floor)
                    If order < minOrder Then
                        minOrder = order
                        minOrderRiser = r1
                    End If
                    If order > maxOrder Then
                        maxOrder = order
                        maxOrderRiser = r1
                    End If
                Next
                For Each r1 As Riser In d.Values
                    Dim r2 As Riser = Me(r1.Key)

                    If r1 Is minOrderRiser Then
                        r2.State = RiserStateKeys.上階
                    ElseIf r1 Is maxOrderRiser Then
                        r2.State = RiserStateKeys.下階
                    Else
                        r2.State = RiserStateKeys.中間階
                    End If
                    r2.GroupNumber = groupNumber

                    '図形を作り直し
                    Dim ptn As Belnedex.DrawingObjects.SdoPoint = r2.Shape.Pin
                    If r2.Floor.Page.Shapes.Contains(r2.Shape) Then
                        r2.Floor.Page.Shapes.Remove(r2.Shape, True)
                    End If
                    'シンボルrootオブジェクト生成
                    r2.Shape = DirectCast(Me.Root.MainWindow.SdoWrapper.CreateSimbolShapes(r2.Floor.Page, PpgGlobalModule.ObjectTypeKeys.ライザー, ptn, CInt(r2.State), PpgGlobalModule.ReservedLayerKeys.Accessories), Belnedex.DrawingObjects.SdoGroupShape)
                    r2.Shape.Tag = r2
                    ' For example, base name "R" in group 2 gives "R-2", and the 下階 end becomes
                    ' "R-2'".
                    r2.RiserName = Me.TubingSystem.RiserBaseName & "-" & r2.GroupNumber.ToString
                    If r2.State = RiserStateKeys.下階 Then
                        r2.RiserName += "'"
                    End If

                Next
            End While
        End Sub
    End Class
End Namespace
