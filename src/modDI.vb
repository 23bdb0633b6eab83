''' <summary>
''' Reads the keyboard through DirectInput and keeps the state of every scan code in aKeys, which
''' the rest of the program reads by the DI_ constants. Initialize creates and acquires the device
''' and must run before CheckKeys. CheckKeys, called once per frame, refreshes both flags of each
''' key. Terminate releases the device.
''' </summary>
Module modDI

    ' DirectInput's DIK scan codes of the keys the game reads.
    Public Const DI_ESC As Integer = 1
    Public Const DI_W As Integer = 17
    Public Const DI_ENTER As Integer = 28
    Public Const DI_LCONTROL As Integer = 29
    Public Const DI_A As Integer = 30
    Public Const DI_S As Integer = 31
    Public Const DI_D As Integer = 32
    Public Const DI_LSHIFT As Integer = 42
    Public Const DI_RSHIFT As Integer = 54
    Public Const DI_SPACE As Integer = 57
    Public Const DI_UP As Integer = 200
    Public Const DI_LEFT As Integer = 203
    Public Const DI_RIGHT As Integer = 205
    Public Const DI_DOWN As Integer = 208

    ''' <summary>
    ''' Pressed: the key is down now. Active: it is down now and was not at the CheckKeys before.
    ''' </summary>
    Public Structure udtKey
        Public Pressed As Boolean
        Public Active As Boolean
    End Structure

    ''' <summary>
    ''' Indexed 0 to 255, one entry for each scan code that a keyboard state byte array can hold.
    ''' </summary>
    Public aKeys(255) As udtKey

    Private DI As DxVBLib.DirectInput
    Private diKeyboard As DxVBLib.DirectInputDevice
    Private diState As DxVBLib.DIKEYBOARDSTATE

    Public Sub Initialize()
        DI = DX.DirectInputCreate()
        diKeyboard = DI.CreateDevice("GUID_SysKeyboard")
        diKeyboard.SetCommonDataFormat(DxVBLib.CONST_DICOMMONDATAFORMATS.DIFORMAT_KEYBOARD)
        ' Background and non-exclusive: keys are read even when the window lacks focus, and other
        ' programs still receive them.
        diKeyboard.SetCooperativeLevel(frmDD.Handle, DxVBLib.CONST_DISCLFLAGS.DISCL_BACKGROUND Or DxVBLib.CONST_DISCLFLAGS.DISCL_NONEXCLUSIVE)
        diKeyboard.Acquire()
    End Sub

    Public Sub CheckKeys()
        diKeyboard.GetDeviceStateKeyboard(diState)
        For i As Integer = 0 To 255
            ' DirectInput sets the high bit of a key's byte while that key is held.
            Dim down As Boolean = (diState.key(i) And &H80) <> 0
            ' Computed from the previous Pressed before the next line overwrites it: a key held
            ' across three calls gives Active true, then false, then false.
            aKeys(i).Active = down And Not aKeys(i).Pressed
            aKeys(i).Pressed = down
        Next
    End Sub

    Public Sub Terminate()
        diKeyboard.Unacquire()
    End Sub
End Module
