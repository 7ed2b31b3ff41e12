Option Explicit On 

''' <summary>
''' 自動テスト用オフセットキー。
''' </summary>
Public Enum TestResourceOffsetKeys
    ''' <summary>
    ''' Offsets step by 20 per control kind up to Toolbar = 220, then jump to 300, 400 and 460.
    ''' </summary>
    Base = 0

    CommandButton = 20  'コマンドボタン
    CheckBox = 40       'チェックボックス
    OptionButton = 60   'ラジオボタン
    ListBox = 80        'リストボックス
    ComboBox = 100      'コンボボックス
    Frame = 120         'フレーム
    ListView = 140      'ListView
    Label = 160         'Label
    Statusbar = 180     'Statusbar
    Tab = 200           'Tab
    Toolbar = 220       'Toolbar
    Spread = 300        'Spread
    Message = 400       'Message
    Other = 460         'その他
End Enum
