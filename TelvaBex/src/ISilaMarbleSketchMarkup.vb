''' <summary>
''' Draws markup with a Graphics object into a given RectangleF body.
''' </summary>
Public Interface ISilaMarbleSketchMarkup
    Sub Paint(ByVal g As Graphics, ByVal body As RectangleF)
End Interface
