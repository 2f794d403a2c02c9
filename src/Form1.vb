''' <summary>
''' Form that holds Timer1; the start test expects Timer1 to be enabled once the application is
''' running.
''' </summary>
Public Class Form1
    Inherits System.Windows.Forms.Form
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer()
End Class
