''' <summary>
''' One thing in the water: a submarine, shot, mine, explosion, splat, jellyfish or monster.
''' </summary>
Public Class clsObject
    Public X As Single
    Public Y As Single
    Public XV As Single
    Public YV As Single
    Public V As Single
    Public R As Single
    Public TTL As Integer
    Public Owner As clsObject
    Public Surface As Integer
    Public ÄrEttMonster As Boolean
    Public Width As Integer
    Public Height As Integer
    Public lightradius As Single

    ''' <summary>
    ''' TTL is the number of frames left; -1 lives until it is hit. Owner is the object that made it.
    ''' </summary>
    Public Sub New(ByVal Surface As Integer, ByVal X As Single, ByVal Y As Single, ByVal XV As Single, ByVal YV As Single, _
        Optional ByVal TTL As Integer = -1, Optional ByVal Owner As clsObject = Nothing, Optional ByVal ÄrEttMonster As Boolean = False)
        Me.Surface = Surface
        Me.X = X
        Me.Y = Y
        Me.XV = XV
        Me.YV = YV
        Me.TTL = TTL
        Me.Owner = Owner
        Me.ÄrEttMonster = ÄrEttMonster
        Width = Surfaces(Surface).srcRect.Right - Surfaces(Surface).srcRect.Left
        Height = Surfaces(Surface).srcRect.Bottom - Surfaces(Surface).srcRect.Top
        ' The glow around it reaches as far as it is wide.
        lightradius = Width
    End Sub
End Class
