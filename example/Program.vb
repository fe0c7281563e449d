' A caller of clsSystem: indexes the text it is given, then looks at the DLL it is given and
' registers it through regsvr32 (stubs/regsvr32 here). Usage: Example TEXT DLLFILE
Module Program
    Sub Main(ByVal Args As String())
        Dim Sys As New clsSystem.clsSystem
        Console.WriteLine("Computer: " & Sys.GetSysName())
        Console.WriteLine("Index of " & Args(0) & ": " & Sys.MyIndex(Args(0)) & ", Chinese: " & Sys.IncludeCHN(Args(0)))
        Console.WriteLine("File " & Sys.GetFileName(Args(1)) & " in " & Sys.GetFilePath(Args(1)) & ", exists: " & Sys.isFileExist(Args(1)))
        Console.WriteLine("Registered: " & Sys.Regsvr32(Args(1)) & " " & Sys.ErrMsg)
    End Sub
End Module
