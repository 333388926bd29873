Imports System.Runtime.InteropServices
Namespace IB_Data_Feed
    ' SKELETON - to be implemented (issue 4)
    Friend Module AppSharedMemory
        Friend SMHP, SMIBI, SMIBO, SMAT, SMATOut, SMLUXout As SharedMem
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
                Return True
            End Function
        End Class
        Friend Class NativeMethod
            <DllImport("kernel32", SetLastError:=True, CharSet:=CharSet.Auto)>
            Public Shared Function CreateFileMapping(hFile As IntPtr, lpAttributes As IntPtr, flProtect As FileProtection, dwMaximumSizeHigh As UInteger, dwMaximumSizeLow As UInteger, lpName As String) As SafeFileMappingHandle
            End Function
            <DllImport("kernel32", SetLastError:=True)>
            Public Shared Function MapViewOfFile(hFileMappingObject As SafeFileMappingHandle, dwDesiredAccess As FileMapAccess, dwFileOffsetHigh As UInteger, dwFileOffsetLow As UInteger, dwNumberOfBytesToMap As UIntPtr) As IntPtr
            End Function
        End Class
        Friend Sub ServerStart()
        End Sub
        Friend Sub ServerEnd()
        End Sub
    End Module
End Namespace
