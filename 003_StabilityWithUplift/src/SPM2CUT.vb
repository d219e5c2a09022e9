Public Class SPM2CUT
    Inherits Form
End Class
