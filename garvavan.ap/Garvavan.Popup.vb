' Declares the form's two labels and timer as public WithEvents fields, so methods can handle
' their events with Handles clauses.
Partial Public Class garvavanMenu
    Inherits System.Windows.Forms.Form


    Public WithEvents username As garvavan.com.Label
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents sysList As garvavan.com.Label
End Class
