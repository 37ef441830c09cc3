Option Strict On
Option Explicit On


Partial Public Class erreur
End Class
