Partial Public Class FrmMain
    Inherits Form

End Class
