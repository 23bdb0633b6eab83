''' <summary>
''' Owns the DirectDraw objects that the rest of the program draws through. Initialize takes the
''' frmDD window full-screen at 1024x768 in 32-bit colour and builds a primary surface with one
''' attached back buffer. LoadSurface turns bitmaps into entries of the shared Surfaces list, and
''' callers keep the returned indexes. Initialize must run first, since LoadSurface uses DD and
''' clsObject's constructor reads Surfaces by index to size itself. Terminate restores the display
''' and drops the references it holds.
''' </summary>
Module modDD

    ' VB6's colour constants, which .NET lacks.
    Public Const vbBlack As Integer = 0
    ''' <summary>
    ''' Read as &amp;HBBGGRR, &amp;HFF00 has only the green byte set.
    ''' </summary>
    Public Const vbGreen As Integer = &HFF00

    Public Structure udtSurface
        Public a As DxVBLib.DirectDrawSurface7
        Public srcRect As DxVBLib.RECT
    End Structure

    Public DD As DxVBLib.DirectDraw7
    Public surfPrimary As DxVBLib.DirectDrawSurface7
    Public surfBackBuffer As DxVBLib.DirectDrawSurface7
    Public Surfaces As New List(Of udtSurface)

    Public Sub Initialize()
        Dim ddsd As DxVBLib.DDSURFACEDESC2
        Dim caps As DxVBLib.DDSCAPS2

        DD = DX.DirectDrawCreate("")
        DD.SetCooperativeLevel(frmDD.Handle, DxVBLib.CONST_DDSCLFLAGS.DDSCL_FULLSCREEN Or DxVBLib.CONST_DDSCLFLAGS.DDSCL_EXCLUSIVE)
        DD.SetDisplayMode(1024, 768, 32, 0, DxVBLib.CONST_DDSDMFLAGS.DDSDM_DEFAULT)

        ' A primary surface with one back buffer: everything is drawn on the back buffer and
        ' shown with surfPrimary.Flip.
        ddsd.lFlags = DxVBLib.CONST_DDSURFACEDESCFLAGS.DDSD_CAPS Or DxVBLib.CONST_DDSURFACEDESCFLAGS.DDSD_BACKBUFFERCOUNT
        ddsd.ddsCaps.lCaps = DxVBLib.CONST_DDSURFACECAPSFLAGS.DDSCAPS_PRIMARYSURFACE Or DxVBLib.CONST_DDSURFACECAPSFLAGS.DDSCAPS_FLIP Or DxVBLib.CONST_DDSURFACECAPSFLAGS.DDSCAPS_COMPLEX
        ddsd.lBackBufferCount = 1
        surfPrimary = DD.CreateSurface(ddsd)
        caps.lCaps = DxVBLib.CONST_DDSURFACECAPSFLAGS.DDSCAPS_BACKBUFFER
        ' The back buffer belongs to the primary's flipping chain, so it is fetched from the
        ' primary rather than created.
        surfBackBuffer = surfPrimary.GetAttachedSurface(caps)
    End Sub

    ''' <summary>
    ''' Loads a bitmap from the program's folder with black as its colour key and returns its index
    ''' in Surfaces.
    ''' </summary>
    Public Function LoadSurface(ByVal sFile As String) As Integer
        Dim ddsd As DxVBLib.DDSURFACEDESC2
        Dim key As DxVBLib.DDCOLORKEY
        Dim s As udtSurface

        ddsd.lFlags = DxVBLib.CONST_DDSURFACEDESCFLAGS.DDSD_CAPS
        ddsd.ddsCaps.lCaps = DxVBLib.CONST_DDSURFACECAPSFLAGS.DDSCAPS_OFFSCREENPLAIN
        s.a = DD.CreateSurfaceFromFile(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sFile), ddsd)
        s.a.SetColorKey(DxVBLib.CONST_DDCKEYFLAGS.DDCKEY_SRCBLT, key)
        s.a.GetSurfaceDesc(ddsd)
        ' Left and Top stay 0, so Right and Bottom are the bitmap's size: a 32x16 bitmap gives
        ' srcRect (0, 0, 32, 16), and clsObject then gets Width 32 and lightradius 32.
        s.srcRect.Right = ddsd.lWidth
        s.srcRect.Bottom = ddsd.lHeight
        Surfaces.Add(s)
        ' The list only grows until Terminate, so the first file loaded gets 0 and each index
        ' stays valid until Clear.
        Return Surfaces.Count - 1
    End Function

    Public Sub Terminate()
        ' Reverses Initialize: the display mode is put back, then the cooperative level returns to
        ' normal.
        DD.RestoreDisplayMode()
        DD.SetCooperativeLevel(frmDD.Handle, DxVBLib.CONST_DDSCLFLAGS.DDSCL_NORMAL)
        ' After this, every index that LoadSurface returned is stale.
        Surfaces.Clear()
        surfBackBuffer = Nothing
        surfPrimary = Nothing
        DD = Nothing
    End Sub
End Module
