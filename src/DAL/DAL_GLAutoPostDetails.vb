''' <summary>Purpose codes of the GL auto-posting screen: the same purposes as the auto-posting screen.</summary>
Public Class DAL_GLAutoPostDetails
    Inherits DAL_AutoPostDetails
End Class
