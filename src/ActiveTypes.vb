' Activity categories as an integer-backed enum.
Namespace IB_Data_Feed
    Friend Enum ActiveTypes
        AMHistory
        AMTick
        AMRTB
        AMOptionList
        AMOptionSnap
        AMStockConID
        AMOptionConID
        AM_Mod_By
        ''' <summary>
        ''' Set to 700; the members above take implicit values 0 through 7.
        ''' </summary>
        AM_BaseValue = 700

    End Enum


End Namespace
