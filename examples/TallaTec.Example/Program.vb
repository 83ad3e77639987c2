''' <summary>
''' The host's part: session globals through R_IGlobalVarInitiator, then the main window.
''' Start the stand-in services first (see README, examples/run).
''' </summary>
Public Module Program

    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        ' Under Mono a blocking service call made under the WinForms synchronization context may never complete.
        WindowsFormsSynchronizationContext.AutoInstall = False
        Dim loInit As TallaTec.R_IGlobalVarInitiator = New TallaTec.R_GlobalVar()
        loInit.Set_CompId("C001")
        loInit.Set_UserId("ADMIN")
        loInit.Set_UserName("Administrator")
        loInit.Set_PrgId("CUST01")
        loInit.Set_CultureUI(R_Common.eCulture.English)
        Dim loCulture As New Globalization.CultureInfo("en-US")
        loInit.Set_CultureFormat(loCulture.NumberFormat, loCulture.DateTimeFormat)
        loInit.Set_TemporaryPath(IO.Path.GetTempPath())
        Application.Run(New MainForm())
    End Sub

End Module
