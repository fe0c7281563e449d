' Stand-in for Windows' regsvr32, which Regsvr32 and RegsvrFile launch through Shell. There is no
' COM here, so "regsvr32 /s FILE" and "regsvr32 /u FILE" only check that FILE exists and say what
' would be registered or unregistered.
Module Regsvr32
    Function Main(ByVal Args As String()) As Integer
        If Args.Length <> 2 OrElse (Args(0) <> "/s" And Args(0) <> "/u") Then
            Console.Error.WriteLine("usage: regsvr32 /s FILE | regsvr32 /u FILE")
            Return 1
        End If
        If Not IO.File.Exists(Args(1)) Then
            Console.Error.WriteLine("regsvr32: " & Args(1) & " not found")
            Return 1
        End If
        Console.WriteLine(If(Args(0) = "/u", "unregistered ", "registered ") & Args(1))
        Return 0
    End Function
End Module
