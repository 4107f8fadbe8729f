' Stand-in for one member of the Visual Basic runtime: GetObject with a moniker needs COM, which
' Mono lacks. The moniker's scheme ("winmgmts" in "winmgmts:\\.\root\cimv2") is taken as the ProgId
' of a class of the program or of an assembly beside it (stubs/wmi for WMI). Being in the root
' namespace, it is found before Microsoft.VisualBasic's GetObject.
Module monikerStandIn

    Friend Function GetObject(ByVal PathName As String) As Object
        Return Interaction.GetObject("", Split(PathName, ":")(0))
    End Function

End Module
