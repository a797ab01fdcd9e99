' Entry point that enables visual styles and GDI+ text rendering, then runs the main form until it
' closes.
Imports TalriVo
Namespace Global.App.Support
    Module StartupModule
        <STAThread()> _
        Friend Sub Main()
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            Application.Run(New TalriVo.frm_Main())
        End Sub
    End Module
End Namespace
