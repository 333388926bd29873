Imports System.Runtime.InteropServices
Namespace IB_Data_Feed
''' <summary>
''' The named maps shared with the charting program (names and sizes in SharedMemNames):
''' SMIBI requests in, SMHP and SMIBO data and status out, SMAT auto-trader commands in, SMATOut and
''' SMLUXout auto-trader and chart-marker values out.
''' </summary>
Friend Module AppSharedMemory
    Friend SMHP, SMIBI, SMIBO, SMAT, SMATOut, SMLUXout As SharedMem
    ''' <summary>
    ''' Size of SMIBI; ReadWSGIBRegistry replaces it with the registry's ReadMemorySize.
    ''' </summary>
    Friend IBReadShareMemorySize As UInteger = 12136UI
    Friend ReadOnly INVALID_HANDLE_VALUE As New IntPtr(-1)
    Friend Enum FileProtection As UInteger
        PAGE_READWRITE = &H4
    End Enum
    Friend Enum FileMapAccess As UInteger
        FILE_MAP_ALL_ACCESS = &HF001F
    End Enum
    Friend Class SafeFileMappingHandle
        Inherits Microsoft.Win32.SafeHandles.SafeHandleZeroOrMinusOneIsInvalid
        Public Sub New()
            MyBase.New(True)
        End Sub
        Protected Overrides Function ReleaseHandle() As Boolean
            Return NativeMethod.CloseHandle(handle)
        End Function
    End Class
    Friend Class NativeMethod
        <DllImport("kernel32", SetLastError:=True, CharSet:=CharSet.Auto)>
        Public Shared Function CreateFileMapping(hFile As IntPtr, lpAttributes As IntPtr, flProtect As FileProtection, dwMaximumSizeHigh As UInteger, dwMaximumSizeLow As UInteger, lpName As String) As SafeFileMappingHandle
        End Function
        <DllImport("kernel32", SetLastError:=True)>
        Public Shared Function MapViewOfFile(hFileMappingObject As SafeFileMappingHandle, dwDesiredAccess As FileMapAccess, dwFileOffsetHigh As UInteger, dwFileOffsetLow As UInteger, dwNumberOfBytesToMap As UIntPtr) As IntPtr
        End Function
        <DllImport("kernel32", SetLastError:=True)>
        Public Shared Function UnmapViewOfFile(lpBaseAddress As IntPtr) As Boolean
        End Function
        <DllImport("kernel32", SetLastError:=True)>
        Public Shared Function CloseHandle(hObject As IntPtr) As Boolean
        End Function
    End Class
    ''' <summary>
    ''' Called from frmMain's constructor. ReadWSGIBRegistry comes first: it sets MaxStockCodes, which
    ''' sizes SMHP's history bars, and IBReadShareMemorySize. The maps must exist before
    ''' InitCommonObjects hands them to the managers, and the timers start last.
    ''' </summary>
    Friend Sub ServerStart()
        ReadWSGIBRegistry()

        ' History bars end at memBarsBase + MaxStockCodes * 9360, memBarsBase being
        ' 4401 + 5 * MaxStockCodes + (MaxStockCodes + 1) + 390 * MaxStockCodes (784882 for 80).
        SMHP = New SharedMem
        SMHP.CreateMap(SMHPName, Math.Max(SMHPMinSize, CUInt(4402 + 9756 * MaxStockCodes)))
        SMIBI = New SharedMem
        SMIBI.CreateMap(SMIBIName, IBReadShareMemorySize)
        SMIBO = New SharedMem
        SMIBO.CreateMap(SMIBOName, SMIBOSize)
        SMAT = New SharedMem
        SMAT.CreateMap(SMATName, SMATSize)
        SMATOut = New SharedMem
        SMATOut.CreateMap(SMATOutName, SMATOutSize)
        SMLUXout = New SharedMem
        SMLUXout.CreateMap(SMLUXoutName, SMLUXoutSize)

        InitCommonObjects()
        InitTimers()
    End Sub
    ''' <summary>
    ''' Called by EndApp: stops the timers, then unmaps and closes every map.
    ''' </summary>
    Friend Sub ServerEnd()
        On Error Resume Next
        KillTimers()
        For Each sm As SharedMem In {SMHP, SMIBI, SMIBO, SMAT, SMATOut, SMLUXout}
            If Not IsNothing(sm) Then sm.CloseMap()
        Next
        SMHP = Nothing
        SMIBI = Nothing
        SMIBO = Nothing
        SMAT = Nothing
        SMATOut = Nothing
        SMLUXout = Nothing
    End Sub
End Module
End Namespace
