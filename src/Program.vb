''' <summary>
''' Start of the program: the globals that frmConnection reads in its field initializer are set
''' first, then the connection panel runs as the main window.
''' </summary>
Module Program

    <STAThread()> _
    Sub Main()

        ' The maintenance controls and the " DEBUG VERSION" title show only in a Debug build.
#If DEBUG Then
        g_MODE_DEBUG = True
#Else
        g_MODE_DEBUG = False
#End If
        g_MODE_SUPERUSER = False
        ' CInterfaces.New sets the same brand again.
        g_BRAND = e_BRAND.SAVE_ENERGY

        Application.EnableVisualStyles()
        ' There is no caller form: the trace-log window, the only user of the caller, opens
        ' without an owner.
        Application.Run(New frmConnection(Nothing))

    End Sub

End Module
