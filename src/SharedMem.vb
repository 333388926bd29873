' Holds a named Windows file mapping backed by the paging file, so processes that use the same
' name share one block of memory. It also reads and writes typed values at byte offsets inside
' that block. CreateMap must succeed before any other member is used, because every read and write
' goes through the view pointer it sets. CloseMap unmaps the view and resets that pointer. Strings
' travel as raw UTF-8 bytes with no length or terminator, so writer and reader must agree on each
' field's offset and byte length.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text

Namespace IB_Data_Feed
Public Class SharedMem
    ' Shared memory advantages:
    ' - no need to create memory file to share between processes
    ' - you need to allocate the same size of memory that required to share
    ' - no disk IO 
    '----------------------------------------------------------------- 
    ' Shared memory constants
    Private ReadOnly mintAddress As Integer
    Private ReadOnly mintHandle As Integer
    Private mhMapFile As AppSharedMemory.SafeFileMappingHandle = Nothing
    Private mpView As IntPtr = IntPtr.Zero
    Friend Const ViewOffset As UInteger = 0
    Friend Const ViewSize As UInteger = 0
    ''' <summary>
    ''' Zeroes the first vintSize bytes of the view by copying a new all-zero array over them. A
    ''' size of zero writes nothing, and any error is ignored, so the caller gets no sign of
    ''' failure.
    ''' </summary>
    Public Sub ClearMemory(ByVal vintSize As Integer)
        On Error Resume Next

        Dim lstrText() As Byte = New Byte(vintSize - 1) {}

        Marshal.Copy(lstrText, 0, mpView, lstrText.Length)
        Exit Sub
    End Sub
    ''' <summary>
    ''' Passing INVALID_HANDLE_VALUE instead of a file makes Windows back the mapping with the
    ''' paging file. The size goes in the low 32 bits with the high part zero. If a mapping with the
    ''' same name already exists, Windows opens that one. Any exception, including the
    ''' Win32Exception for an invalid handle, becomes a False return.
    ''' </summary>
    Public Function CreateMap(ByVal vstrUniqueID As String, ByVal vintSize As UInteger) As Boolean
        Try
            mhMapFile = AppSharedMemory.NativeMethod.CreateFileMapping(AppSharedMemory.INVALID_HANDLE_VALUE, IntPtr.Zero,
                                       AppSharedMemory.FileProtection.PAGE_READWRITE, 0, vintSize,
                                       vstrUniqueID)
            If mhMapFile.IsInvalid = True Then
                Throw New Win32Exception
            End If

            ' Zero offsets and a zero length map the whole mapping from its start, so every
            ' accessor offset counts from byte 0 of the shared block.
            mpView = AppSharedMemory.NativeMethod.MapViewOfFile(mhMapFile, AppSharedMemory.FileMapAccess.FILE_MAP_ALL_ACCESS,
                                                                0, 0, 0)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Errors are ignored, so calling this when CreateMap never ran or failed returns quietly.
    ''' </summary>
    Friend Sub CloseMap()
        On Error Resume Next
        ' The view is unmapped before the handle closes; later reads or writes fail instead of
        ' touching freed memory.
        AppSharedMemory.NativeMethod.UnmapViewOfFile(mpView)
        mpView = IntPtr.Zero
        mhMapFile.Close()
    End Sub

    Friend Function GetByte(ByVal vintOffset As Integer) As Byte
        Return Marshal.ReadByte(mpView, vintOffset)
    End Function
    Friend Function GetBytes(ByVal vintOffset As Integer, ByVal vintLength As Integer) As Byte()
        Dim lbytByte() As Byte = New Byte(vintLength - 1) {}

        ' An offset of zero or below copies from the start of the view, so -4 reads from byte 0.
        ' The string and write methods split on offset in the same way.
        If vintOffset > 0 Then
            Marshal.Copy(IntPtr.Add(mpView, vintOffset), lbytByte, 0, vintLength)
        Else
            Marshal.Copy(mpView, lbytByte, 0, vintLength)
        End If

        Return lbytByte
    End Function
    ''' <summary>
    ''' The offset here is a Short, so this reader reaches at most 32767 bytes into the view.
    ''' </summary>
    Friend Function GetInt16(ByVal vintOffset As Short) As Short
        Return Marshal.ReadInt16(mpView, vintOffset)
    End Function
    Friend Function GetInt32(ByVal vintOffset As Integer) As Integer
        Return Marshal.ReadInt32(mpView, vintOffset)
    End Function
    Friend Function GetString(ByVal vintOffset As Integer, ByVal vintLength As Integer) As String
        Dim lbytText() As Byte = New Byte(vintLength - 1) {}
        Dim lstrText As String

        If vintOffset > 0 Then
            Marshal.Copy(IntPtr.Add(mpView, vintOffset), lbytText, 0, vintLength)
        Else
            Marshal.Copy(mpView, lbytText, 0, vintLength)
        End If

        ' All vintLength bytes are decoded, so zero bytes after a shorter string come back as NUL
        ' characters. For example, a 10-byte cleared field holding "ABC" returns "ABC" plus seven
        ' NULs.
        lstrText = Encoding.UTF8.GetString(lbytText)
        Return lstrText
    End Function
    Friend Sub WriteByte(ByVal vByte As Byte, ByVal vintOffset As Integer)
        If vintOffset > 0 Then
            Marshal.WriteByte(IntPtr.Add(mpView, vintOffset), vByte)
        Else
            Marshal.WriteByte(mpView, vByte)
        End If
    End Sub
    Friend Sub WriteBytes(ByVal vBytes() As Byte, ByVal vintOffset As Integer)
        If vintOffset > 0 Then
            Marshal.Copy(vBytes, 0, IntPtr.Add(mpView, vintOffset), vBytes.Length)
        Else
            Marshal.Copy(vBytes, 0, mpView, vBytes.Length)
        End If
    End Sub
    Friend Sub WriteInt16(ByVal vInt16 As Int16, ByVal vintOffset As Integer)
        If vintOffset > 0 Then
            Marshal.WriteInt16(IntPtr.Add(mpView, vintOffset), vInt16)
        Else
            Marshal.WriteInt16(mpView, vInt16)
        End If
    End Sub
    Friend Sub WriteInt32(ByVal vInt32 As Int32, ByVal vintOffset As Integer)
        If vintOffset > 0 Then
            Marshal.WriteInt32(IntPtr.Add(mpView, vintOffset), vInt32)
        Else
            Marshal.WriteInt32(mpView, vInt32)
        End If
    End Sub
    Friend Sub WriteSingle(ByVal vSingle As Single, ByVal vintOffset As Integer)
        ' BitConverter gives four bytes in the machine's byte order, so the reading process must
        ' decode them the same way.
        Dim lbytSingle() As Byte = BitConverter.GetBytes(vSingle)

        If vintOffset > 0 Then
            Marshal.Copy(lbytSingle, 0, IntPtr.Add(mpView, vintOffset), lbytSingle.Length)
        Else
            Marshal.Copy(lbytSingle, 0, mpView, lbytSingle.Length)
        End If
    End Sub
    Friend Sub WriteString(ByVal vstrString As String, ByVal vintOffset As Integer)
        Dim lbytText() As Byte

        ' Only the encoded bytes are written, and "é" takes two of them. Bytes left by a longer
        ' earlier string stay in place past the new end unless the field is cleared.
        lbytText = Encoding.UTF8.GetBytes(vstrString)

        If vintOffset > 0 Then
            Marshal.Copy(lbytText, 0, IntPtr.Add(mpView, vintOffset), lbytText.Length)
        Else
            Marshal.Copy(lbytText, 0, mpView, lbytText.Length)
        End If
    End Sub
End Class
End Namespace
