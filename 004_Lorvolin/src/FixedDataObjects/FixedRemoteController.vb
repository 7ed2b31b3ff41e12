' Loads the remote controller table into keyed FixedRemoteController items, sorted by the Order
' column. ReadField converts the text flags with CBool and parses several comma-separated key
' lists. It reads the zone-controller, option and panel columns only when
' FixedDatas.Root.ApplicationMode is 海外版. In any other mode those lists stay empty, PanelType
' stays 0, ZoneControllerSetFlag stays False and ZoneControllerSetImage stays "".
Imports Microsoft.VisualBasic

Namespace FixedDataObjects
    ''' <summary>
    ''' 固定データ・リモコン
    ''' </summary>
    <Serializable>
    Public Class FixedRemoteController
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedRemoteControllers, Integer, FixedRemoteController)


        Public Order As Integer = 0
        Public ModelNumber As String = ""
        Public CategoryKey As Integer = 0
        Public CategoryName As String = ""
        Public ImageName As String = ""
        Public HideFlag As Boolean = False
        Public IsWirelessSender As Boolean = False
        Public IsWirelessReceiver As Boolean = False
        Public IsMainOnly As Boolean = False
        Public IsZoneController As Boolean = False
        ''' <summary>
        ''' This and the other key lists are Nothing until ReadField runs. ReadField then always
        ''' creates every one of them, although some may be left empty.
        ''' </summary>
        Public SelectableOutdoorUnitDivisionKeys As List(Of Integer)
        Public NotCombinedIndoorUnitDivisions As List(Of Integer)
        Public CombinedRemoConKeys As List(Of Integer)

        Public ControlTerminal1 As String = ""
        Public ControlTerminal2 As String = ""
        Public IsNeedT10 As Boolean = False

        Public CancelMainOnlyInDiviKeys As List(Of Integer)

        Public DefaultWirelessSenderKey As Integer = 0

        Public ZoneControllerSetFlag As Boolean = False
        Public ZoneControllerSetKeys As List(Of Integer)
        Public ZoneControllerSetImage As String = ""
        Public ZoneControllerMainKeys As List(Of Integer)

        Public OptionKeys As List(Of Integer)
        Public PanelType As Integer = 0

        Public Sub New(ByVal ownerCollection As FixedRemoteControllers, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        Public Sub ReadField(ByVal dr As ExcelMasterDatabase.Record)
            ' CStr throws on DBNull, so ModelNumber must be filled in every row.
            _text = CStr(dr.Item("ModelNumber"))
            Order = CInt(dr.Item("Order"))
            ModelNumber = dr.Item("ModelNumber").ToString()
            CategoryKey = CInt(dr.Item("CategoryKey"))
            CategoryName = dr.Item("CategoryName").ToString()
            ' Stored in lower case whatever case the cell uses, so any lookup by image name has to
            ' compare in lower case.
            ImageName = dr.Item("ImageName").ToString.ToLower
            ' CBool on the cell text accepts "True", "False" and numeric text such as "0" or "1".
            ' An empty cell gives "", which CBool rejects with an InvalidCastException.
            HideFlag = CBool(dr.Item("HideFlag").ToString)
            IsWirelessSender = CBool(dr.Item("IsWirelessSender").ToString)
            IsWirelessReceiver = CBool(dr.Item("IsWirelessReceiver").ToString)
            IsMainOnly = CBool(dr.Item("IsMainOnly").ToString)
            IsZoneController = CBool(dr.Item("IsZoneController").ToString)
            If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                ZoneControllerSetFlag = CBool(dr.Item("ZoneControllerSetFlag").ToString)
            End If


            SelectableOutdoorUnitDivisionKeys = New List(Of Integer)
            ' The VB Split of an empty cell returns one empty string, and the length check then
            ' skips it. For example, "10,,20,a" yields [10, 20], because TryParse rejects "a".
            Dim arrayDivisionKey() As String = Split(dr.Item("SelectableOutdoorUnitDivisionKeys").ToString(), ",")
            For Each divisionKeyText As String In arrayDivisionKey
                Dim iKey As Integer 'int.Parseで呼び出し元に変更
                If divisionKeyText.Length > 0 AndAlso Integer.TryParse(divisionKeyText, iKey) Then
                    SelectableOutdoorUnitDivisionKeys.Add(iKey)
                End If
            Next

            NotCombinedIndoorUnitDivisions = New List(Of Integer)
            Dim arrayIndoorDivision() As String = Split(dr.Item("NotCombinedIndoorUnitDivision").ToString(), ",")
            For Each strDivision As String In arrayIndoorDivision
                Dim iDivision As Integer
                If strDivision.Length > 0 AndAlso Integer.TryParse(strDivision, iDivision) Then
                    NotCombinedIndoorUnitDivisions.Add(iDivision)
                End If
            Next

            CombinedRemoConKeys = New List(Of Integer)
            Dim arrayCombined() As String = Split(dr.Item("CombinedRemoConKeys").ToString(), ",")
            For Each strKey As String In arrayCombined
                Dim iKey As Integer 'int.Parseで呼び出し元に変更
                If strKey.Length > 0 AndAlso Integer.TryParse(strKey, iKey) Then
                    CombinedRemoConKeys.Add(iKey)
                End If
            Next
            ControlTerminal1 = dr.Item("ControlTerminal1").ToString
            ControlTerminal2 = dr.Item("ControlTerminal2").ToString
            IsNeedT10 = CBool(dr.Item("IsNeedT10").ToString)

            'Ver.20.03 リモコン（選択可能な組み合わせ）にダイアグラム追加
            CancelMainOnlyInDiviKeys = New List(Of Integer)
            ' Unlike the other lists, entries here go through CInt with no TryParse, so a
            ' non-numeric entry such as "a" throws and stops the row from loading. Empty entries
            ' are still skipped.
            Dim arrayMainOnly = Split(dr.Item("CancelMainOnlyInDiviKeys").ToString(), ",")
            For Each strKey In arrayMainOnly
                If strKey.Length > 0 Then
                    Dim cancelKey = CInt(strKey)
                    CancelMainOnlyInDiviKeys.Add(cancelKey)
                End If
            Next
            ' This column must hold a number. CInt on DBNull or on empty text throws.
            DefaultWirelessSenderKey = CInt(dr.Item("DefaultWirelessSenderKey"))

            ' These three lists are created before the mode check, so outside 海外版 they are empty
            ' lists rather than Nothing.
            ZoneControllerSetKeys = New List(Of Integer)
            ZoneControllerMainKeys = New List(Of Integer)
            OptionKeys = New List(Of Integer)
            If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                Dim ZoneControllerSetArray() As String = Split(dr.Item("ZoneControllerSetKeys").ToString(), ",")
                For Each setKeyText As String In ZoneControllerSetArray
                    Dim iKey As Integer
                    If setKeyText.Length > 0 AndAlso Integer.TryParse(setKeyText, iKey) Then
                        ZoneControllerSetKeys.Add(iKey)
                    End If
                Next
                ZoneControllerSetImage = dr.Item("ZoneControllerSetImage").ToString.ToLower
                Dim ZoneControllerMainArray() As String = Split(dr.Item("ZoneControllerMainKeys").ToString(), ",")
                For Each mainKeyText As String In ZoneControllerMainArray
                    Dim iKey As Integer 'int.Parseで呼び出し元に変更
                    If mainKeyText.Length > 0 AndAlso Integer.TryParse(mainKeyText, iKey) Then
                        ZoneControllerMainKeys.Add(iKey)
                    End If
                Next

                Dim OptionArray() As String = Split(dr.Item("OptionKeys").ToString(), ",")
                ' The variable is shared across the whole loop. TryParse overwrites it on every
                ' entry, and it sets it to 0 when parsing fails, but only successful parses are
                ' added.
                Dim RemoteControllerOptionKey As Integer
                For Each optionKeyText As String In OptionArray
                    If optionKeyText.Length > 0 AndAlso Integer.TryParse(optionKeyText, RemoteControllerOptionKey) Then
                        OptionKeys.Add(RemoteControllerOptionKey)
                    End If
                Next

                ' PanelType is read only in 海外版 mode. Elsewhere it keeps its default of 0.
                PanelType = CInt(dr.Item("PanelType"))
            End If
        End Sub

    End Class

    Public Class FixedRemoteControllers
        Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedRemoteControllers, Integer, FixedRemoteController)

        Private Const _tableName As String = "RemoteControllers"

        Public Sub New(ByVal table As ExcelMasterDatabase.Table)

            ' LINQ ordering is stable, so rows with equal Order keep their worksheet sequence.
            ' Items are added, and later enumerated, in this order.
            Dim list = From rec In table.RecordSet Order By rec.Item("Order") Select rec

            For Each dr In list
                Add(CInt(dr.Fields("Key"))).ReadField(dr)
            Next

        End Sub

        ''' <summary>
        ''' Factory the base collection calls from Add, so each new item is owned by this
        ''' collection.
        ''' </summary>
        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return New FixedRemoteController(Me, key)
        End Function

    End Class
End Namespace
