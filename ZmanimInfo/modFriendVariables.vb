''' <summary>
''' Holds flags that other code in the project can read or set, plus two numeric option constants.
''' </summary>
Module modFriendVariables
    Dim P As String = "٠١٢٣٤٥٦٧٨٩"
    Public Password_Is_True As Boolean = False
    Public Nisan_Gartevio As Boolean = False
    Public Demo As Boolean = False
    Public AutoSummer As Byte
    Public Const ViewOpt_Herbst_Month As Short = 2000
    Public Const ViewOpt_Herbst_Day As Short = 2001

End Module
