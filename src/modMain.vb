Module modMain

    ' Arguments: application name, company NIF, test environment (True/False), connection string.
    Sub Main(args As String())
        Application.Run(New frmMain(args(0), args(1), CBool(args(2)), args(3)))
    End Sub

End Module
