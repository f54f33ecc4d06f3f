Option Strict On
Option Explicit On


Partial Public Class PWJRView

End Class
