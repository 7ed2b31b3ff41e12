' Node types for central control. None is -1, and the values 1 to 3 cover 系統, indoor units and
' their remote controls. Controller and adaptor devices start at 10 and run consecutively up to
' ControllerAdaptor at 28. Every member has an explicit value, so reordering members leaves their
' numbers unchanged, and a new member needs its own distinct number.
Namespace DocumentObjects
Public Enum CentralControllerNodeTypes

    None = -1
    ''' <summary>系統.</summary>
    系統 = 1
    ''' <summary>室内機.</summary>
    室内機 = 2
    ''' <summary>室内機_リモコン類.</summary>
    室内機_リモコン類 = 3

    ''' <summary>ＩＣ.</summary>
    IC = 10
    ''' <summary>ＣＡ.</summary>
    CA = 11
    ''' <summary>ＰＡ.</summary>
    PA = 12
    ''' <summary>ＰＡ.</summary>
    PA_OP = 13
    ''' <summary>ＳＣ.</summary>
    SC = 14
    ''' <summary>リンク.</summary>
    Link = 15
    ''' <summary>サードパーティ．</summary>
    ThirdParty = 16
    ''' <summary>非常停止．</summary>
    EmergencyShutdown = 17
    ''' <summary>クラウドコントローラ．</summary>
    CloudController = 18
    ''' <summary>Seripara I/O．</summary>
    SeriparaIO = 19
    ''' <summary>LonWork Interface．</summary>
    LonWorkInterface = 20
    ''' <summary>ONOFFコントローラ．</summary>
    ONOFFController = 21
    ''' <summary>スケジュールタイマ．</summary>
    ScheduleTimer = 22
    ''' <summary>ＰＡLine．</summary>
    PA_Line = 23
    ''' <summary>BACnetアダプタ</summary>
    BACnetAdaptor = 24
    ''' <summary>遠隔監視アダプタ</summary>
    RemoteMonitoringAdaptor = 25
    ''' <summary>パルスメータ</summary>
    PulseMeter = 26
    RemoteStation = 27
    ControllerAdaptor = 28

End Enum
End Namespace
