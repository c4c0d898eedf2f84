Public Class WindowManagerForm
    Inherits Form
End Class
