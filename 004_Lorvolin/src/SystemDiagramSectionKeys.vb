''' <summary>
''' System diagram sections numbered 1 to 6 in order. First and Last alias the values 1 and 6, so a
''' loop from First to Last visits all six sections.
''' </summary>
Public Enum SystemDiagramSectionKeys

    ''' <summary>冷媒配管-配管サイズ</summary>
    冷媒配管_配管サイズ = 1

    ''' <summary>冷媒配管-配管長チェック</summary>
    冷媒配管_配管長チェック

    ''' <summary>冷媒配管-継ぎ手一覧</summary>
    冷媒配管_継ぎ手一覧

    ''' <summary>冷媒配管-機器一覧</summary>
    冷媒配管_機器一覧

    ''' <summary>操作配線-線種</summary>
    操作配線_線種

    ''' <summary>操作配線-コントローラ一覧</summary>
    操作配線_コントローラ一覧

    ''' <summary>先頭.</summary>
    First = SystemDiagramSectionKeys.冷媒配管_配管サイズ
    ''' <summary>末尾.</summary>
    Last = SystemDiagramSectionKeys.操作配線_コントローラ一覧

End Enum
