Namespace IB_Data_Feed
''' <summary>
''' Names and fixed sizes of the named maps shared with the charting program. Also linked into
''' stubs/ChartStandIn, so both sides use one list.
''' </summary>
Friend Module SharedMemNames
    Friend Const SMHPName As String = "IBFeedHistPrice"
    Friend Const SMIBIName As String = "IBFeedRequestsIn"
    Friend Const SMIBOName As String = "IBFeedStatusOut"
    Friend Const SMATName As String = "IBFeedATCommands"
    Friend Const SMATOutName As String = "IBFeedATOut"
    Friend Const SMLUXoutName As String = "IBFeedLuxOut"
    ''' <summary>
    ''' Covers the fixed offsets up to 982358 and the window records read from 980256 (255 x 16
    ''' bytes, up to 984336). The history bars are added on top by MaxStockCodes.
    ''' </summary>
    Friend Const SMHPMinSize As UInteger = 1048576UI
    ''' <summary>
    ''' Start status, status, tick, error version, ID, code and the 100-character message end at 115.
    ''' </summary>
    Friend Const SMIBOSize As UInteger = 256UI
    ''' <summary>
    ''' Command bytes 0, 1, 5, 6 and action slot 255 read from 7 + 255 * 128 - 1 for 128 bytes, up to 32774.
    ''' </summary>
    Friend Const SMATSize As UInteger = 33024UI
    ''' <summary>
    ''' Call block from 7, put block from 2048, 28-byte records each.
    ''' </summary>
    Friend Const SMATOutSize As UInteger = 4096UI
    ''' <summary>
    ''' Counter at 0, code at 1..5, Single at 8.
    ''' </summary>
    Friend Const SMLUXoutSize As UInteger = 16UI
End Module
End Namespace
