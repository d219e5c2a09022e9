Public Class SPM2BERM
    Inherits Form
End Class
