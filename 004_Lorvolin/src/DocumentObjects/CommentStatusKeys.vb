' Comment status keys are grouped by hundreds per owner: OU from 100, SU at 150, IU from 200, TS
' at 300, tubes from 400, then 500 to 800.
Namespace DocumentObjects
Public Enum CommentStatusKeys
    Normal = 0

    OU_DrawingNo = 100
    ''' <summary>
    ''' Members without a value count up from the one before, so OU_Comment is 101 and
    ''' OU_ModelNumber is 102.
    ''' </summary>
    OU_Comment
    OU_ModelNumber

    SU_ModelNumber = 150

    IU_DrawingNo = 200
    IU_Comment
    IU_RoomName
    IU_ModelNumber

    TS_Name = 300

    Tube_LengthText = 400
    Tube_RenewalGaz
    Tube_RenewalLiquid
    Tube_RenewalDischarge

    Riser_Information = 500
    Adaptor_ModelNumber = 600
    '' ''２０１２１０１８　改修作成　ここから
    Br_Information = 700
    '' ''２０１２１０１８　改修作成　ここまで

    '' ''２０１４１０２５　ここから
    Ud_Information = 800
    '' ''２０１４１０２５　ここまで

End Enum
End Namespace
