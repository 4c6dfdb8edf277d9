Option Strict On
Option Explicit On

Partial Public Class ucTopNav

End Class
