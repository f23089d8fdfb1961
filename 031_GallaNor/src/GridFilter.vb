Public Class GridFilter
    Inherits UserControl
End Class
