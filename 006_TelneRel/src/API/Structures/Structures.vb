Imports System.Runtime.InteropServices

Namespace API.Structures
    Public Structure BlendFunctionStruct
        Public BlendOp As Byte
        Public BlendFlags As Byte
        Public SourceConstantAlpha As Byte
        Public AlphaFormat As Byte
    End Structure

    Public Structure KEYBDINPUT
        Public wVk As UShort
        Public wScan As UShort
        Public dwFlags As UInteger
        Public time As Long
        Public dwExtraInfo As UInteger
    End Structure

    Public Structure MONITORINFO
        Public cbSize As Long
        Public rcMonitor As RECT
        Public rcWork As RECT
        Public dwFlags As Long
    End Structure

    Public Structure POINT
        Public x As Long
        Public y As Long
    End Structure

    Public Structure PointStruct
        Public X As Integer
        Public Y As Integer
    End Structure

    ''' <summary>
    ''' Field order is left, top, right, bottom. Width is right minus left, and height is bottom
    ''' minus top.
    ''' </summary>
    Public Structure RECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    Public Structure SizeStruct
        Public X As Integer
        Public Y As Integer
    End Structure

    ''' <summary>
    ''' Pack 1 puts Count at offset 0, Luid at 4 and Attr at 12, for 16 bytes in all. Default
    ''' alignment would pad Luid to offset 8.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure TokPriv1Luid
        Public Count As Integer
        Public Luid As Long
        Public Attr As Integer
    End Structure
End Namespace
