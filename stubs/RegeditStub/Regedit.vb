' Stand-in for Windows' regedit, which RegeditFile launches through Shell. It works on Mono's
' registry: "regedit FILE" imports the keys and string values of a .reg file, and
' "regedit /e FILE" exports the hives that RegMainKey names to FILE in the same form.
Imports Microsoft.Win32

Module Regedit
    ReadOnly Hives As RegistryKey() = {Registry.ClassesRoot, Registry.CurrentUser, Registry.LocalMachine, Registry.Users, Registry.CurrentConfig}

    Function Main(ByVal Args As String()) As Integer
        If Args.Length = 2 AndAlso Args(0).ToLower() = "/e" Then
            Dim Export As New List(Of String) From {"Windows Registry Editor Version 5.00"}
            For Each Hive As RegistryKey In Hives
                ExportKey(Hive, Export)
            Next
            IO.File.WriteAllLines(Args(1), Export, Text.Encoding.Unicode)
            Return 0
        End If
        If Args.Length <> 1 Then
            Console.Error.WriteLine("usage: regedit FILE | regedit /e FILE")
            Return 1
        End If
        Dim Lines() As String = IO.File.ReadAllLines(Args(0))
        If Lines.Length = 0 OrElse (Lines(0).Trim() <> "REGEDIT4" And Lines(0).Trim() <> "Windows Registry Editor Version 5.00") Then
            Console.Error.WriteLine("regedit: " & Args(0) & " is not a registry file")
            Return 1
        End If
        Dim Key As RegistryKey = Nothing
        For Each Line As String In Lines.Skip(1).Select(Function(l) l.Trim())
            If Line.StartsWith("[") AndAlso Line.EndsWith("]") Then
                Dim Path As String = Line.Substring(1, Line.Length - 2)
                Dim Hive As RegistryKey = Hives.First(Function(h) Path = h.Name OrElse Path.StartsWith(h.Name & "\"))
                Key = If(Path = Hive.Name, Hive, Hive.CreateSubKey(Path.Substring(Hive.Name.Length + 1)))
            ElseIf Line.StartsWith("""") AndAlso Key IsNot Nothing Then
                Dim Split As Integer = Line.IndexOf("""=""")
                Key.SetValue(Unescape(Line.Substring(1, Split - 1)), Unescape(Line.Substring(Split + 3, Line.Length - Split - 4)))
            End If
        Next
        Return 0
    End Function

    ' Writes a key line, its string values and then its subkeys, as .reg files list them.
    Sub ExportKey(ByVal Key As RegistryKey, ByVal Lines As List(Of String))
        Lines.Add("")
        Lines.Add("[" & Key.Name & "]")
        For Each Name As String In Key.GetValueNames()
            Dim Value As Object = Key.GetValue(Name)
            If TypeOf Value Is String Then Lines.Add("""" & Escape(Name) & """=""" & Escape(Value) & """")
        Next
        For Each Name As String In Key.GetSubKeyNames()
            Dim SubKey As RegistryKey = Key.OpenSubKey(Name)
            If SubKey IsNot Nothing Then ExportKey(SubKey, Lines)
        Next
    End Sub

    Function Escape(ByVal Text As String) As String
        Return Text.Replace("\", "\\").Replace("""", "\""")
    End Function

    Function Unescape(ByVal Text As String) As String
        Return Text.Replace("\""", """").Replace("\\", "\")
    End Function
End Module
