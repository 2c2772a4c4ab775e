Public Class Form10

End Class
