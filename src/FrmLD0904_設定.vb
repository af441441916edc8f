Public Class FrmLD0904_設定
    Inherits Form
End Class
