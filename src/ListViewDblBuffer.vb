''' <summary>
''' ListView with double buffering and no background erase, to cut flicker when it is cleared and
''' refilled each tick.
''' </summary>
Public Class ListViewDblBuffer

    'Required for designer support
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        ' Registering with the container lets the container dispose this control.
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Win Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.SetStyle(ControlStyles.Opaque, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)

    End Sub

End Class
