' Stand-in for DirectX 7 for Visual Basic (DxVBLib) on this machine: DirectInput's keyboard reads
' the X display's keys itself (libX11), as DirectInput reads the device and not the window.

Public Enum CONST_DICOMMONDATAFORMATS
    DIFORMAT_KEYBOARD = 1
End Enum

Public Enum CONST_DISCLFLAGS
    DISCL_NONEXCLUSIVE = 2
    DISCL_BACKGROUND = 8
End Enum

Public Structure DIKEYBOARDSTATE
    Public key() As Byte
End Structure

Public Class DirectInput
    Public Function CreateDevice(ByVal guid As String) As DirectInputDevice
        Return New DirectInputDevice
    End Function
End Class

Public Class DirectInputDevice
    Private Declare Function XOpenDisplay Lib "libX11" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XQueryKeymap Lib "libX11" (ByVal display As IntPtr, ByVal keys() As Byte) As Integer
    Private Declare Function XCloseDisplay Lib "libX11" (ByVal display As IntPtr) As Integer
    Private Declare Function XKeysymToKeycode Lib "libX11" (ByVal display As IntPtr, ByVal keysym As Long) As Byte

    ' The keys that the program reads: DIK scan codes and the X keysyms of the same keys.
    Private Shared ReadOnly DIK() As Integer = {1, 17, 28, 29, 30, 31, 32, 42, 50, 54, 57, 78, 157, 200, 203, 205, 208}
    Private Shared ReadOnly Keysym() As Long = {&HFF1B, &H77, &HFF0D, &HFFE3, &H61, &H73, &H64, &HFFE1, &H6D, &HFFE2, &H20, &HFFAB, &HFFE4, &HFF52, &HFF51, &HFF53, &HFF54}
    Private Display As IntPtr
    Private Keycode(DIK.Length - 1) As Byte

    Public Sub SetCommonDataFormat(ByVal format As CONST_DICOMMONDATAFORMATS)
    End Sub

    Public Sub SetCooperativeLevel(ByVal hwnd As Integer, ByVal flags As CONST_DISCLFLAGS)
    End Sub

    Public Sub Acquire()
        Display = XOpenDisplay(IntPtr.Zero)
        For i As Integer = 0 To DIK.Length - 1
            Keycode(i) = XKeysymToKeycode(Display, Keysym(i))
        Next
    End Sub

    Public Sub Unacquire()
        XCloseDisplay(Display)
    End Sub

    ' key(n) is &H80 while the key with DIK code n is held.
    Public Sub GetDeviceStateKeyboard(ByRef state As DIKEYBOARDSTATE)
        Dim keymap(31) As Byte
        XQueryKeymap(Display, keymap)
        ReDim state.key(255)
        For i As Integer = 0 To DIK.Length - 1
            If (keymap(Keycode(i) \ 8) >> (Keycode(i) Mod 8) And 1) = 1 Then state.key(DIK(i)) = &H80
        Next
    End Sub
End Class
