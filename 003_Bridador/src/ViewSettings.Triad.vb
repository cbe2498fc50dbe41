Partial Class ViewSettings

    ''' <summary>
    ''' The parts of the triad, as TriadHitTest gives them: the X, Y and Z arrows, which turn the
    ''' view onto the plane across them, and the ball, which turns it to an isometric view.
    ''' </summary>
    Enum TriadPoints
        None = 0
        YZ = 1
        ZX = 2
        XY = 3
        Iso = 4
    End Enum

End Class
