<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests' own key to ZmanimInfo's licence check: each test class calls Unlock first, before
''' its first Hebrew-date call, since the year table is built once, on first use.
''' </summary>
Module Licence
    Public ReadOnly Jerusalem As CSS.PlaceProperties = ModAstroFunction.PlaceDataByNumber(0)

    Sub Unlock()
        ZmanimInfo.modFriendVariables.Password_Is_True = True
    End Sub
End Module
