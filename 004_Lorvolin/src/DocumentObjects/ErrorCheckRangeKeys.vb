' Selects which errors a check covers: All is 0, and three single categories are numbered 1 to 3.
Namespace DocumentObjects
Public Enum ErrorCheckRangeKeys
    ''' <summary>すべてのエラーをチェックします。</summary>
    All = 0
    ''' <summary>冷媒配管のエラーのみチェックします。</summary>
    冷媒配管
    ''' <summary>操作配線のエラーのみチェックします。</summary>
    操作配線
    ''' <summary>電源配線のエラーのみチェックします。</summary>
    電源配線
End Enum
End Namespace
