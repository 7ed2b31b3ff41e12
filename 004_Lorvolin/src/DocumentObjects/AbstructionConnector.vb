' Models a connector between two abstraction objects, holding a base Length and a FixedTube
' master, and collects size-up pipe sets that decide whether a size-up or a reducer is needed. Add
' merges incoming sets into AdditionalTubeInformations, and NeedSizeUp and NeedReducer read that
' list, comparing it with Length. GetTotalLength separately sums the lengths of related objects by
' their type.
Imports Lorvolin.FixedDataObjects

Namespace DocumentObjects
Public Class AbstructionConnector
    Inherits AbstructionBase

    Public Sub New(objType As PpgGlobalModule.ObjectTypeKeys, obj As Object, lengthValue As Double, masterValue As FixedTube)
        MyBase.New(objType, obj)

        ' A Tube with no OwnerCollection only triggers an audible beep; construction then carries
        ' on unchanged.
        If TypeOf obj Is Tube AndAlso DirectCast(obj, Tube).OwnerCollection Is Nothing Then
            Beep()
        End If

        Length = lengthValue
        Master = masterValue
    End Sub

    ''' <summary>
    ''' サイズアップ理由
    ''' </summary>
    Public SizeUpReasons As New List(Of SizeUpTypes)
    ''' <summary>
    ''' サイズアップ必要かどうか
    ''' </summary>
    Public ReadOnly Property NeedSizeUp As Boolean
        Get
            NeedSizeUp = False
            If AdditionalTubeInformations.Count > 0 Then
                NeedSizeUp = True
            End If
        End Get
    End Property

    ''' <summary>
    ''' レジューサー必要かどうか
    ''' </summary>
    Public ReadOnly Property NeedReducer As Boolean
        Get
            NeedReducer = False
            ' One set shorter than Length needs a reducer: with Length 10, a set of 6 gives True,
            ' while a set of 10 or 12 gives False. Two or more sets need one regardless of length.
            If AdditionalTubeInformations.Count = 1 AndAlso AdditionalTubeInformations(0).Length < Length Then
                NeedReducer = True
            ElseIf AdditionalTubeInformations.Count > 1 Then
                NeedReducer = True
            End If
        End Get
    End Property

    Public Function GetTotalLength() As Double
        GetTotalLength = 0
        For Each rObj As Object In RelatedObjects
            Select Case PpgGlobalModule.GetObjectType(rObj)
                Case PpgGlobalModule.ObjectTypeKeys.配管
                    GetTotalLength += DirectCast(rObj, Tube).Length
                Case PpgGlobalModule.ObjectTypeKeys.ライザー
                    Dim rRiser As Riser = rObj
                    ' Risers count only when they are inside risers, adding the height between
                    ' risers.
                    If rRiser.IsInsideRiser Then
                        GetTotalLength += rRiser.GetBetweenRiserHeight
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                    Dim rUpDown As UpDown = rObj
                    ' The up/down height can be negative, so its absolute value is added.
                    GetTotalLength += Convert.ToDouble(Math.Abs(rUpDown.UpDownHeight))
            End Select
        Next
    End Function

    Public Property AdditionalTubeInformations As New List(Of SizeUpInfoPipeSet)
    Public Property Length As Double = 0.0
    Public Property Master As FixedTube = Nothing
    Public Property InObject As AbstructionObject = Nothing
    Public Property OutObject As AbstructionObject = Nothing
    Public Property IsMainConnector As Boolean = False
    Public Property IsCompulsionSizeUp As Boolean = False

    Public Sub Add(si As SizeUpInfoPipeSet)

        Dim bAdd As Boolean = True

        ' 長さ0は無視する
        If si.Length <> 0 AndAlso si.Length < 0.2 Then
            Return
        End If

        For Each tubeSet As SizeUpInfoPipeSet In AdditionalTubeInformations
            ' An equal-length set absorbs the new one by OR-ing the flags, so gas at 5 plus liquid
            ' at 5 becomes gas and liquid at 5.
            If tubeSet.Length = si.Length Then
                ' 同じ長さのフラグを加算しておく(同長さの場合は何もしなくてOKなはず)
                If tubeSet.Gas OrElse si.Gas Then
                    tubeSet.Gas = True
                End If
                If tubeSet.Liquid OrElse si.Liquid Then
                    tubeSet.Liquid = True
                End If
                If tubeSet.Discharge OrElse si.Discharge Then
                    tubeSet.Discharge = True
                End If
                bAdd = False
                Exit For
            Else
                ' When the flags are identical but the lengths differ, the first such set keeps
                ' the longer length.
                If tubeSet.Gas = si.Gas AndAlso tubeSet.Liquid = si.Liquid AndAlso tubeSet.Discharge = si.Discharge Then
                    If tubeSet.Length < si.Length Then
                        tubeSet.Length = si.Length
                    End If
                    bAdd = False
                    Exit For
                End If
            End If
        Next
        ' The set is appended only when no equal-length or same-flag set absorbed it.
        If bAdd Then
            AdditionalTubeInformations.Add(si)
        End If
    End Sub
End Class
End Namespace
