Module modgen

    ' The installer's debug log; frmPre closes it at the end of its run when the flag is set.
    Friend g_fInstallerDebug As Boolean = False
    Friend g_DebugStream As IO.StreamWriter

End Module
