''' <summary>
''' InterfaceImplementation creates and disposes this form with the others; nothing else calls it.
''' </summary>
Public Class DelptOpt
    Inherits System.Windows.Forms.Form
End Class
