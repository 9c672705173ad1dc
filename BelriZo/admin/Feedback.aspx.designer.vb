Option Strict On
Option Explicit On


Partial Public Class admin_Feedback

End Class
