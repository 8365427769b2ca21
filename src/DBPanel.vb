''' <summary>
''' The preview panel: a Panel that paints double-buffered, so redrawing each frame does not flicker.
''' </summary>
Public Class DBPanel
    Inherits Panel

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub
End Class
