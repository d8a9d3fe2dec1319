' Entry point: shows a splash form, then the main form.
Imports Gxtractor.Forms
Namespace Gxtractor
Module Program
    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New FrmSplash())
        ' Runs only after the splash form's message loop ends.
        Application.Run(New FrmMain())
    End Sub
End Module
End Namespace
