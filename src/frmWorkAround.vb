''' <summary>
''' Declares the frmWorkAround class, which defines no members of its own.
''' </summary>
Public Class frmWorkAround

End Class
