Option Strict Off
Option Explicit On

Partial Public Class mobile
End Class
