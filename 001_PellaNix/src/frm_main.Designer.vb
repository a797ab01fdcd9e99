' The designer part that frm_main lacks: its two components, InitializeComponent, the
' constructor and the start of the program.
Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    Friend WithEvents t_scan_camera As System.Windows.Forms.Timer
    Friend WithEvents upd_filewatcher As System.IO.FileSystemWatcher

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.t_scan_camera = New System.Windows.Forms.Timer(Me.components)
        Me.upd_filewatcher = New System.IO.FileSystemWatcher()
        CType(Me.upd_filewatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.upd_filewatcher.SynchronizingObject = Me
        Me.ClientSize = New System.Drawing.Size(284, 61)
        Me.Name = "frm_main"
        CType(Me.upd_filewatcher, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    ' Started as: PellaNix.exe "<encrypted UPDATE_PATH>~<camera id>". frm_main_Load reads the
    ' argument itself.
    <STAThread()>
    Public Shared Sub Main()
        Application.Run(New frm_main())
    End Sub
End Class
