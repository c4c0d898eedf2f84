''' <summary>
''' Class declaration for a page title form; it declares no members.
''' </summary>
Public Class PageTitleForm

End Class
