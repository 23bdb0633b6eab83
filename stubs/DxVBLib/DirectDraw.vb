' Stand-in for DirectX 7 for Visual Basic (DxVBLib) on this machine: DirectDraw's surfaces are
' 32-bit System.Drawing bitmaps, and Flip shows the back buffer in the window.

Public Enum CONST_DDSCLFLAGS
    DDSCL_NORMAL = 8
    DDSCL_FULLSCREEN = 1
    DDSCL_EXCLUSIVE = 16
End Enum

Public Enum CONST_DDSDMFLAGS
    DDSDM_DEFAULT = 0
End Enum

Public Enum CONST_DDSURFACEDESCFLAGS
    DDSD_CAPS = 1
    DDSD_BACKBUFFERCOUNT = 32
End Enum

Public Enum CONST_DDSURFACECAPSFLAGS
    DDSCAPS_BACKBUFFER = 4
    DDSCAPS_COMPLEX = 8
    DDSCAPS_FLIP = 16
    DDSCAPS_OFFSCREENPLAIN = 64
    DDSCAPS_PRIMARYSURFACE = 512
End Enum

Public Enum CONST_DDCKEYFLAGS
    DDCKEY_SRCBLT = 8
End Enum

Public Enum CONST_DDBLTFASTFLAGS
    DDBLTFAST_NOCOLORKEY = 0
    DDBLTFAST_SRCCOLORKEY = 1
    DDBLTFAST_WAIT = 16
End Enum

Public Enum CONST_DDFLIPFLAGS
    DDFLIP_WAIT = 1
End Enum

Public Structure RECT
    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer
End Structure

Public Structure DDSCAPS2
    Public lCaps As CONST_DDSURFACECAPSFLAGS
End Structure

Public Structure DDSURFACEDESC2
    Public lFlags As CONST_DDSURFACEDESCFLAGS
    Public ddsCaps As DDSCAPS2
    Public lBackBufferCount As Integer
    Public lWidth As Integer
    Public lHeight As Integer
End Structure

Public Structure DDCOLORKEY
    Public low As Integer
    Public high As Integer
End Structure

Public Class DirectX7
    Public Function DirectDrawCreate(ByVal guid As String) As DirectDraw7
        Return New DirectDraw7
    End Function

    Public Function DirectInputCreate() As DirectInput
        Return New DirectInput
    End Function
End Class

Public Class DirectDraw7
    Private Window As Form
    Private OldBounds As Rectangle
    Private Mode As Size

    ''' <summary>
    ''' The flags are ignored and no exclusive mode is taken; only the window is kept, unlike
    ''' DirectDraw.
    ''' </summary>
    Public Sub SetCooperativeLevel(ByVal hdl As Integer, ByVal flags As CONST_DDSCLFLAGS)
        Window = Control.FromHandle(New IntPtr(hdl))
    End Sub

    ' The mode is the window's size, at (0, 0): no window manager maximises it here.
    Public Sub SetDisplayMode(ByVal w As Integer, ByVal h As Integer, ByVal bpp As Integer, ByVal ref As Integer, ByVal mode As CONST_DDSDMFLAGS)
        ' bpp and the refresh rate are ignored and the screen's own mode never changes, unlike
        ' DirectDraw's SetDisplayMode.
        Me.Mode = New Size(w, h)
        OldBounds = Window.Bounds
        Window.WindowState = FormWindowState.Normal
        Window.Bounds = New Rectangle(0, 0, w, h)
    End Sub

    Public Sub RestoreDisplayMode()
        Window.Bounds = OldBounds
    End Sub

    ' Only the primary surface is asked for; its back buffer comes with it.
    Public Function CreateSurface(ByRef dd As DDSURFACEDESC2) As DirectDrawSurface7
        ' dd is ignored: every call makes a new primary with its own back buffer at the mode's
        ' size.
        Dim primary As New DirectDrawSurface7(New Bitmap(Mode.Width, Mode.Height, Imaging.PixelFormat.Format32bppRgb))
        primary.Window = Window
        primary.BackBuffer = New DirectDrawSurface7(New Bitmap(Mode.Width, Mode.Height, Imaging.PixelFormat.Format32bppRgb))
        Return primary
    End Function

    Public Function CreateSurfaceFromFile(ByVal file As String, ByRef dd As DDSURFACEDESC2) As DirectDrawSurface7
        Using loaded As Image = Image.FromFile(file)
            Return New DirectDrawSurface7(New Bitmap(loaded))
        End Using
    End Function
End Class

Public Class DirectDrawSurface7
    Friend Window As Form
    Friend BackBuffer As DirectDrawSurface7
    Private ReadOnly Picture As Bitmap
    Private ReadOnly G As Graphics
    Private ReadOnly KeyAttributes As New Imaging.ImageAttributes
    Private FillColor As Color = Color.Black
    Private ForeColor As Color = Color.Black
    Private FillSolid As Boolean = True

    Friend Sub New(ByVal picture As Bitmap)
        Me.Picture = picture
        G = Graphics.FromImage(picture)
    End Sub

    Public Function GetAttachedSurface(ByRef caps As DDSCAPS2) As DirectDrawSurface7
        Return BackBuffer
    End Function

    Public Sub GetSurfaceDesc(ByRef surface As DDSURFACEDESC2)
        surface.lWidth = Picture.Width
        surface.lHeight = Picture.Height
    End Sub

    Public Sub SetColorKey(ByVal flags As CONST_DDCKEYFLAGS, ByRef val As DDCOLORKEY)
        KeyAttributes.SetColorKey(ColorTranslator.FromOle(val.low), ColorTranslator.FromOle(val.high))
    End Sub

    Public Function BltFast(ByVal dx As Integer, ByVal dy As Integer, ByVal ddS As DirectDrawSurface7, ByRef srcRect As RECT, ByVal trans As CONST_DDBLTFASTFLAGS) As Integer
        Dim w As Integer = srcRect.Right - srcRect.Left
        Dim h As Integer = srcRect.Bottom - srcRect.Top
        Dim keys As Imaging.ImageAttributes = Nothing
        If (trans And CONST_DDBLTFASTFLAGS.DDBLTFAST_SRCCOLORKEY) <> 0 Then keys = ddS.KeyAttributes
        G.DrawImage(ddS.Picture, New Rectangle(dx, dy, w, h), srcRect.Left, srcRect.Top, w, h, GraphicsUnit.Pixel, keys)
        Return 0
    End Function

    ''' <summary>
    ''' The back buffer is copied to the window instead of being swapped with the primary. ddS and
    ''' flags are ignored, and window messages are pumped, which DirectDraw's Flip does not do.
    ''' </summary>
    Public Sub Flip(ByVal ddS As DirectDrawSurface7, ByVal flags As CONST_DDFLIPFLAGS)
        Using screen As Graphics = Window.CreateGraphics()
            screen.DrawImageUnscaled(BackBuffer.Picture, 0, 0)
        End Using
        Application.DoEvents()
    End Sub

    ' Colours come as Visual Basic writes them, &HBBGGRR.
    Public Sub SetFillColor(ByVal color As Integer)
        FillColor = ColorTranslator.FromOle(color)
    End Sub

    Public Sub SetForeColor(ByVal color As Integer)
        ForeColor = ColorTranslator.FromOle(color)
    End Sub

    Public Sub SetFillStyle(ByVal style As Integer)
        FillSolid = (style = 0)
    End Sub

    Public Sub DrawBox(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        If FillSolid Then
            Using brush As New SolidBrush(FillColor)
                G.FillRectangle(brush, x1, y1, x2 - x1, y2 - y1)
            End Using
        End If
        Using pen As New Pen(ForeColor)
            G.DrawRectangle(pen, x1, y1, x2 - x1 - 1, y2 - y1 - 1)
        End Using
    End Sub

    Public Sub DrawLine(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        Using pen As New Pen(ForeColor)
            G.DrawLine(pen, x1, y1, x2, y2)
        End Using
    End Sub

    Public Sub DrawText(ByVal x As Integer, ByVal y As Integer, ByVal text As String, ByVal b As Boolean)
        Using brush As New SolidBrush(ForeColor)
            G.DrawString(text, Control.DefaultFont, brush, x, y)
        End Using
    End Sub
End Class
