Namespace FixedDataObjects
    Public Enum CalcLayoutModeKeys
        Normal
        UX4
    End Enum
    ''' <summary>
    ''' None is -1 and 0 is unused, so an uninitialized field holds no named controller.
    ''' </summary>
    Public Enum CentralControllerTypes
        None = -1
        P_AIMS = 1                 'P-AIMS
        IntelligentController = 2  'ｲﾝﾃﾘｼﾞｪﾝﾄ 　UX2-2
        SystemController = 3       'ｼｽﾃﾑｺﾝﾄﾛｰﾗ  　UX5-3
        CommunicationAdaptor = 4   '通信用ｱﾀﾞﾌﾟﾀ
        SeriParaIOUnit = 5         'ｼﾘﾊﾟﾗI/Oユニット
        OnOffController = 6        'ON/OFFコン 　UX2-3
        ScheduleTimer = 7          'スケジュールタイマー　UX5-4
        CloudController = 8        'クラウドコントローラ　UX2-4
        LonWorkInterface = 9       'Lon-Work用Ｉ／Ｆ　UX5-5
        EmergencyShutdown = 10     '非常停止 UX4-3
        ThirdPartyExternalController = 11     '第三者外部コントローラ UX5-6
        BACnetAdaptor = 12         'BACnet UX2-5
        RemoteMonitoringAdaptor = 13 '遠隔監視  UX2-6
        PulseMeter = 14            'パルスメータ   UX22-17
        RemoteStation = 15         'ﾘﾓｰﾄｽﾃｰｼｮﾝ　      UX2-1
        ControllerAdaptor = 16     'コントローラアダプタ UX2-7
    End Enum

    Public Enum PAIMSCategoryTypes
        None = -1
        Normal = 1
        Mini = 2
        Nano = 3
    End Enum

    ''' <summary>
    ''' The values are implicit, so First is 0 and is therefore the default.
    ''' </summary>
    Public Enum IndoorUnitGenerationKeys
        First  '旧製品（～2000番台）
        Second '新製品（2001番以降）
    End Enum

    Public Enum MaxElevationModeKeys
        直接
        計算
    End Enum

    ''' <summary>
    ''' The value 0 is no refrigerant, and None is -1, so an unset field is neither.
    ''' </summary>
    Public Enum RefrigerantTypeKeys
        None = -1
        R410 = 1
        R32 = 2
        WX = 3
    End Enum

    Public Enum OutdoorUnitSpecialActionKeys
        None = 0
        GHP_SGWH850orSGWZ850 = 1 'SGWH850orSGWZ850
        GHP_T1_WMulti = 2 'T1とW-Multiの組み合わせ
        GHP_TGWH850orTGWZ850 = 3 'TGWH850orTGWZ850
    End Enum

    Public Enum ExtraDataKeys
        None = -1
        システム追加冷媒量 = 1
    End Enum
End Namespace
