''' <summary>
''' Holds the shared ObjectCreator and TextManager instances; both are Nothing until assigned.
''' </summary>
Module MainModule

    Public ObjectCreator As ObjectCreator = Nothing
    Public TextManager As Lorvolin.TextManager = Nothing

End Module
