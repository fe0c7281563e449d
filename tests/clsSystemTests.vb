Imports Xunit
Imports RegMainKey = clsSystem.clsSystem.RegMainKey
Imports RegXiangMu = clsSystem.clsSystem.RegXiangMu

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Every test calls the library as a caller does, on a fresh clsSystem. Paths are given with
' backslashes, as the library builds them; MONO_IOMAP=all maps them on Linux.
Public Class clsSystemTests
    Implements IDisposable

    ''' <summary>
    ''' Tests drive clsSystem through its public methods only, with xUnit building a new instance of
    ''' this class, and so a fresh clsSystem and work folder, for each test. The constructor creates
    ''' a uniquely named temporary folder, and Dispose deletes it and then removes the
    ''' clsSystemTests key from every hive. Parallel runs are turned off for the assembly because
    ''' tests share registry keys and port 25. Some tests start outside processes: regedit and
    ''' regsvr32 through the library, and a python3 aiosmtpd mail server.
    ''' </summary>
    Private ReadOnly Sys As New clsSystem.clsSystem
    ''' <summary>
    ''' Every registry write goes below this key, so the SOFTWARE and clsSystemTests pair in Dispose
    ''' can remove it all from each hive.
    ''' </summary>
    Private Const TestKey As String = "SOFTWARE\clsSystemTests"
    ''' <summary>
    ''' Format "N" gives 32 hex digits with no dashes. Slashes become backslashes and a trailing "\"
    ''' is added, so tests can append names directly, as in Work &amp; "a.dll".
    ''' </summary>
    Private ReadOnly Work As String = IO.Path.Combine(IO.Path.GetTempPath(), "clsSystemTests" & Guid.NewGuid().ToString("N")).Replace("/", "\") & "\"

    Public Sub New()
        IO.Directory.CreateDirectory(Work)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete also removes files and subfolders that tests leave behind.
        IO.Directory.Delete(Work, True)
        For Each Hive As RegMainKey In [Enum].GetValues(GetType(RegMainKey))
            ' The result is not checked, because a hive the test never wrote to has no key to
            ' delete and gives False, as the final DeleteReg test shows.
            Sys.DeleteReg(Hive, "SOFTWARE", "clsSystemTests", RegXiangMu.SubKeyTree)
        Next
    End Sub

    <Fact>
    Public Sub GetSysNameGivesTheMachineName()
        Assert.Equal(Environment.MachineName, Sys.GetSysName())
    End Sub

    <Fact>
    Public Sub WriteRegThenReadRegInEveryHive()
        For Each Hive As RegMainKey In [Enum].GetValues(GetType(RegMainKey))
            ' The hive's own name goes into the value, so reading it back from the wrong hive
            ' would fail the equality. The key name is Chinese, so non-ASCII names are covered
            ' too.
            Assert.True(Sys.WriteReg(Hive, TestKey & "\温度", "值", "36.5 " & Hive.ToString()), Sys.ErrMsg)
            Assert.Equal("36.5 " & Hive.ToString(), Sys.ReadReg(Hive, TestKey & "\温度", "值"))
        Next
    End Sub

    <Fact>
    Public Sub ReadRegOfMissingKeyOrValue()
        ' A missing key gives "" and sets ErrMsg.
        Assert.Equal("", Sys.ReadReg(RegMainKey.CurrentUser, TestKey & "\missing", "x"))
        Assert.NotEqual("", Sys.ErrMsg)
        Sys.WriteReg(RegMainKey.CurrentUser, TestKey, "a", "1")
        ' A missing value under an existing key also gives "" but leaves ErrMsg empty, which is
        ' how a caller tells the two cases apart.
        Assert.Equal("", Sys.ReadReg(RegMainKey.CurrentUser, TestKey, "missing"))
        Assert.Equal("", Sys.ErrMsg)
        ' Passing 0 as the hive is expected to fail with a message.
        Assert.Equal("", Sys.ReadReg(0, TestKey, "a"))
        Assert.NotEqual("", Sys.ErrMsg)
    End Sub

    <Fact>
    Public Sub DeleteRegRemovesValueSubKeyAndTree()
        Sys.WriteReg(RegMainKey.CurrentUser, TestKey, "v", "1")
        Sys.WriteReg(RegMainKey.CurrentUser, TestKey & "\tree\leaf", "v", "1")
        Sys.WriteReg(RegMainKey.CurrentUser, TestKey & "\empty", "v", "1")
        ' Deleting its only value leaves "empty" with no values or subkeys, so the SubKey delete
        ' below succeeds. "tree" still holds "leaf", so only SubKeyTree removes it.
        Sys.DeleteReg(RegMainKey.CurrentUser, TestKey & "\empty", "v", RegXiangMu.Value)

        Assert.True(Sys.DeleteReg(RegMainKey.CurrentUser, TestKey, "v", RegXiangMu.Value), Sys.ErrMsg)
        Assert.True(Sys.DeleteReg(RegMainKey.CurrentUser, TestKey, "empty", RegXiangMu.SubKey), Sys.ErrMsg)
        Assert.False(Sys.DeleteReg(RegMainKey.CurrentUser, TestKey, "tree", RegXiangMu.SubKey))
        Assert.NotEqual("", Sys.ErrMsg)
        Assert.True(Sys.DeleteReg(RegMainKey.CurrentUser, TestKey, "tree", RegXiangMu.SubKeyTree), Sys.ErrMsg)

        Assert.Equal("", Sys.ReadReg(RegMainKey.CurrentUser, TestKey, "v"))
        Assert.Equal("", Sys.ReadReg(RegMainKey.CurrentUser, TestKey & "\tree\leaf", "v"))
        Assert.NotEqual("", Sys.ErrMsg)
        ' Deleting a value that is already gone, or one under a missing key, returns False.
        Assert.False(Sys.DeleteReg(RegMainKey.CurrentUser, TestKey, "v", RegXiangMu.Value))
        Assert.False(Sys.DeleteReg(RegMainKey.CurrentUser, TestKey & "\missing", "v", RegXiangMu.Value))
    End Sub

    <Fact>
    Public Sub RegeditFileImportsAndBacksUp()
        ' The folder name has a space, so the paths handed to regedit contain one.
        Dim Folder As String = Work & "Program Files\"
        IO.Directory.CreateDirectory(Folder)
        ' In .reg form each doubled backslash stands for one, so this value reads back as
        ' C:\Program Files\UF.
        IO.File.WriteAllLines(Folder & "import.reg", {"Windows Registry Editor Version 5.00", "",
            "[HKEY_CURRENT_USER\" & TestKey & "\Imported]", """路径""=""C:\\Program Files\\UF""", """名称""=""用友"""})
        ' A value written beforehand must show up in the backup, which proves the export ran
        ' before the import.
        Sys.WriteReg(RegMainKey.CurrentUser, TestKey & "\Imported", "名称", "旧值")
        Assert.True(Sys.RegeditFile(Folder & "import.reg", Folder & "backup.reg"), Sys.ErrMsg)
        Assert.Contains("""名称""=""旧值""", IO.File.ReadAllText(Folder & "backup.reg"))
        ' The import runs in a separate process, so the test polls every 200 ms, for up to 15
        ' seconds, until the old value is replaced.
        Dim Deadline As Date = Now.AddSeconds(15)
        While Sys.ReadReg(RegMainKey.CurrentUser, TestKey & "\Imported", "名称") = "旧值" And Now < Deadline
            Threading.Thread.Sleep(200)
        End While
        Assert.Equal("用友", Sys.ReadReg(RegMainKey.CurrentUser, TestKey & "\Imported", "名称"))
        Assert.Equal("C:\Program Files\UF", Sys.ReadReg(RegMainKey.CurrentUser, TestKey & "\Imported", "路径"))
    End Sub

    <Fact>
    Public Sub FileAndPathChecks()
        IO.File.WriteAllText(Work & "a.dll", "x")
        Assert.True(Sys.isFileExist(Work & "a.dll"))
        ' A wildcard pattern counts as existing when some file matches it.
        Assert.True(Sys.isFileExist(Work & "*.dll"))
        Assert.False(Sys.isFileExist(Work & "b.dll"))
        Assert.False(Sys.isFileExist(""))
        Assert.Equal("b.dll", Sys.GetFileName("C:\a\b.dll"))
        Assert.Equal("b.dll", Sys.GetFileName("b.dll"))
        ' The returned folder keeps its trailing backslash. A bare file name has no folder and
        ' gives "".
        Assert.Equal("C:\a\", Sys.GetFilePath("C:\a\b.dll"))
        Assert.Equal("", Sys.GetFilePath("b.dll"))
    End Sub

    <Fact>
    Public Sub StringChecks()
        ' The second argument is a comma-separated list, and any one match gives True.
        Assert.True(Sys.IncludeStr("abcdef", "x,a"))
        Assert.False(Sys.IncludeStr("abcdef", "x,y"))
        Assert.True(Sys.IncludeCHN("ab中c"))
        Assert.False(Sys.IncludeCHN("abc"))
        ' The text is split on the separator, which may be longer than one character, and the part
        ' at the index is returned. "ab" has no "=", yet index 1 still gives the whole string,
        ' while index 2 of "a=b" gives Nothing.
        Assert.Equal("a", Sys.GetSubString("a=b", "=", 0))
        Assert.Equal("value", Sys.GetSubString("key::value", "::", 1))
        Assert.Equal("ab", Sys.GetSubString("ab", "=", 1))
        Assert.Null(Sys.GetSubString("a=b", "=", 2))
    End Sub

    <Fact>
    Public Sub FilesAndFolders()
        IO.File.WriteAllText(Work & "f.txt", "old")
        ' CreateFile on an existing file truncates it to zero length.
        Assert.True(Sys.CreateFile(Work & "f.txt"), Sys.ErrMsg)
        Assert.Equal(0, New IO.FileInfo(Work & "f.txt").Length)
        Assert.True(Sys.CreateFile(Work & "new.txt"), Sys.ErrMsg)
        Assert.True(Sys.DelFile(Work & "new.txt"), Sys.ErrMsg)
        Assert.False(Sys.isFileExist(Work & "new.txt"))
        ' A missing parent folder makes CreateFile fail.
        Assert.False(Sys.CreateFile(Work & "no\such\f.txt"))

        IO.Directory.CreateDirectory(Work & "d\sub")
        Assert.True(Sys.DelPath(Work & "d\sub", False), Sys.ErrMsg)
        IO.File.WriteAllText(Work & "d\f.txt", "x")
        ' Without the recursive flag, a folder that still holds a file is not deleted and ErrMsg
        ' is set.
        Assert.False(Sys.DelPath(Work & "d", False))
        Assert.NotEqual("", Sys.ErrMsg)
        Assert.True(Sys.DelPath(Work & "d", True), Sys.ErrMsg)
        Assert.False(IO.Directory.Exists(Work & "d"))
    End Sub

    <Fact>
    Public Sub DllRegistration()
        IO.Directory.CreateDirectory(Work & "src")
        IO.Directory.CreateDirectory(Work & "save")
        IO.Directory.CreateDirectory(Work & "back")
        IO.File.WriteAllText(Work & "src\u8.dll", "new")
        IO.File.WriteAllText(Work & "save\u8.dll", "old")
        ' The new copy from src replaces the one in save, and save's old copy is moved into back
        ' first.
        Assert.True(Sys.RegsvrFile(Work & "src\u8.dll", Work & "save", Work & "back", False), Sys.ErrMsg)
        Assert.Equal("new", IO.File.ReadAllText(Work & "save\u8.dll"))
        Assert.Equal("old", IO.File.ReadAllText(Work & "back\u8.dll"))
        Assert.True(Sys.RegsvrFile(Work & "save\u8.dll", "", "", True), Sys.ErrMsg)
        Assert.True(Sys.Regsvr32(Work & "save\u8.dll"), Sys.ErrMsg)

        ' A missing file gives Nothing, not False, along with a message that contains the full
        ' path.
        Assert.Null(Sys.Regsvr32(Work & "missing.dll"))
        Assert.Equal("文件【" & Work & "missing.dll】不存在。", Sys.ErrMsg)
        IO.File.WriteAllText(Work & "save\u8.dll", "old")
        ' The backup folder does not exist, so the call fails with the backup error, and save
        ' still holds "old", which shows the backup step runs before the overwrite.
        Assert.False(Sys.RegsvrFile(Work & "src\u8.dll", Work & "save\", Work & "noback", False))
        Assert.StartsWith("备份源文件错误。", Sys.ErrMsg)
        Assert.Equal("old", IO.File.ReadAllText(Work & "save\u8.dll"))
    End Sub

    <Fact>
    Public Sub TextFiles()
        Assert.True(Sys.WriteTxtFile(Work & "t.txt", {"第一行", "second"}), Sys.ErrMsg)
        ' ReadTxtFile appends to the array it is given, so "kept" stays first.
        Dim Lines As String() = {"kept"}
        Assert.True(Sys.ReadTxtFile(Work & "t.txt", Lines), Sys.ErrMsg)
        Assert.Equal({"kept", "第一行", "second"}, Lines)
        ' The file is written in Encoding.Default with no byte-order mark.
        IO.File.WriteAllBytes(Work & "ansi.txt", Text.Encoding.Default.GetBytes("无标记"))
        Dim Ansi As String() = {}
        Assert.True(Sys.ReadTxtFile(Work & "ansi.txt", Ansi), Sys.ErrMsg)
        Assert.Equal({"无标记"}, Ansi)

        ' ReadBinFile reads UTF-16 text and splits it on CRLF into two lines.
        IO.File.WriteAllBytes(Work & "u.txt", Text.Encoding.Unicode.GetBytes("宽字符" & vbCrLf & "wide"))
        Dim Wide As String() = {}
        Assert.True(Sys.ReadBinFile(Work & "u.txt", Wide), Sys.ErrMsg)
        Assert.Equal({"宽字符", "wide"}, Wide)

        Dim Unset As String()
        ' An array that was never assigned makes ReadTxtFile return False.
        Assert.False(Sys.ReadTxtFile(Work & "t.txt", Unset))
        Assert.False(Sys.ReadTxtFile(Work & "missing.txt", Lines))
        Assert.NotEqual("", Sys.ErrMsg)
    End Sub

    <Fact>
    Public Sub GetWinVersionOnlyNamesXP()
        ' Any OS version string without "Windows NT 5.1" is expected to give Nothing.
        Assert.Equal(If(Environment.OSVersion.ToString().Contains("Windows NT 5.1"), "WinXPsp2", Nothing), Sys.GetWinVersion())
    End Sub

    <Fact>
    Public Sub SpecialFolders()
        Const Install As String = "SOFTWARE\UFSoft\UF2000\2.0\Install\CurrentInst"
        Dim System32 As String = Environment.GetFolderPath(Environment.SpecialFolder.System)
        ' boot is the System32 path up to and including its first backslash, so
        ' "C:\Windows\system32" gives "C:\".
        Assert.Equal(System32.Substring(0, System32.IndexOf("\") + 1), Sys.GetTeSHuPath(clsSystem.clsSystem.SysPath.boot))
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\", Sys.GetTeSHuPath(clsSystem.clsSystem.SysPath.ProgramFiles))
        Assert.Equal(System32 & "\", Sys.GetTeSHuPath(clsSystem.clsSystem.SysPath.System))
        Assert.Equal(System32 & "\ufcomsql\", Sys.GetTeSHuPath(clsSystem.clsSystem.SysPath.UfComSQL))
        Try
            Assert.True(Sys.WriteReg(RegMainKey.LocalMachine, Install, "UFOCONFIGFILE", "D:\UFSMART"), Sys.ErrMsg)
            ' TongSetup comes from the UFOCONFIGFILE value, with "\" appended.
            Assert.Equal("D:\UFSMART\", Sys.GetTeSHuPath(clsSystem.clsSystem.SysPath.TongSetup))
        Finally
            ' The Finally removes the vendor key even when an assert fails, so the check below
            ' runs without it.
            Sys.DeleteReg(RegMainKey.LocalMachine, "SOFTWARE", "UFSoft", RegXiangMu.SubKeyTree)
        End Try
        ' Without the key, TongSetup gives only "\" and sets ErrMsg.
        Assert.Equal("\", Sys.GetTeSHuPath(clsSystem.clsSystem.SysPath.TongSetup))
        Assert.NotEqual("", Sys.ErrMsg)
    End Sub

    <Fact>
    Public Sub XmlRecords()
        IO.File.WriteAllText(Work & "users.xml", "<users><user><编号>0001</编号><密码>123</密码></user></users>")
        ' The values fill the record's columns in order, so "0002" goes to 编号 and "456" to 密码.
        Assert.True(Sys.InsertXML(Work & "users.xml", {"0002", "456"}), Sys.ErrMsg)
        Assert.True(Sys.UpdateXML(Work & "users.xml", {"0002", "789"}, "[编号]='0002'"), Sys.ErrMsg)
        Dim Value As String = ""
        Assert.True(Sys.ReadXML(Work & "users.xml", "[编号]='0002'", "密码", Value), Sys.ErrMsg)
        Assert.Equal("789", Value)
        Assert.True(Sys.DelXML(Work & "users.xml", "[编号]='0001'"), Sys.ErrMsg)
        Dim Ds As DataSet = Sys.GetDSFromXML(Work & "users.xml")
        Assert.Equal(1, Ds.Tables(0).Rows.Count)
        Assert.Equal("0002", Ds.Tables(0).Rows(0)("编号"))
    End Sub

    <Fact>
    Public Sub XmlMissingFileOrNoMatch()
        Dim Value As String = "unchanged"
        ' A missing file makes every XML method fail, and InsertXML's message names the path.
        Assert.False(Sys.InsertXML(Work & "none.xml", {"1"}))
        Assert.Equal("文件[ " & Work & "none.xml ]不存在", Sys.ErrMsg)
        Assert.False(Sys.DelXML(Work & "none.xml", "[a]='1'"))
        Assert.False(Sys.UpdateXML(Work & "none.xml", {"1"}, "[a]='1'"))
        Assert.False(Sys.ReadXML(Work & "none.xml", "[a]='1'", "a", Value))
        Assert.Null(Sys.GetDSFromXML(Work & "none.xml"))

        IO.File.WriteAllText(Work & "x.xml", "<rows><row><a>1</a></row></rows>")
        Assert.False(Sys.DelXML(Work & "x.xml", "[a]='2'"))
        Assert.Equal("没有找到需要删除的值。", Sys.ErrMsg)
        Assert.False(Sys.UpdateXML(Work & "x.xml", {"3"}, "[a]='2'"))
        ' With no matching row, ReadXML returns False and leaves the ByRef value untouched.
        Assert.False(Sys.ReadXML(Work & "x.xml", "[a]='2'", "a", Value))
        Assert.Equal("没有得到任何值", Sys.ErrMsg)
        Assert.Equal("unchanged", Value)
        Assert.Equal("1", Sys.GetDSFromXML(Work & "x.xml").Tables(0).Rows(0)("a"))
    End Sub

    <Fact>
    Public Sub SendMailDeliversToTheServer()
        For Each Folder As String In {"cur", "new", "tmp"}
            IO.Directory.CreateDirectory(Work & "mail\" & Folder)
        Next
        ' The Mailbox handler stores mail as a Maildir, which is why cur, new and tmp were
        ' created. python3 is given the path with forward slashes.
        Dim Server As Process = Process.Start("/usr/bin/python3", "-m aiosmtpd -n -l localhost:25 -c aiosmtpd.handlers.Mailbox " & Work.Replace("\", "/") & "mail")
        Try
            Dim Deadline As Date = Now.AddSeconds(15)
            Do
                Try
                    Using Probe As New Net.Sockets.TcpClient("localhost", 25)
                    End Using
                    Exit Do
                Catch ex As Net.Sockets.SocketException When Now < Deadline
                    Threading.Thread.Sleep(200)
                End Try
            Loop
            Assert.True(Sys.SendMail("localhost", "user", "pass", "from@example.com", "to@example.com", "测试邮件", "第一行" & vbCrLf & "second line"), Sys.ErrMsg)
            Dim Stored As String = IO.File.ReadAllText(IO.Directory.GetFiles(Work & "mail\new").Single())
            Assert.Contains("From: <from@example.com>", Stored)
            Assert.Contains("To: <to@example.com>", Stored)
            ' The subject has to arrive as a UTF-8 Base64 encoded-word, and decoding it gives back
            ' the Chinese text.
            Dim Subject As String = Text.RegularExpressions.Regex.Match(Stored, "Subject: =\?utf-8\?B\?(.+)\?=").Groups(1).Value
            Assert.Equal("测试邮件", Text.Encoding.UTF8.GetString(Convert.FromBase64String(Subject)))
            ' Carriage returns are stripped so line endings compare equal. The body has to follow
            ' the blank line that ends the headers.
            Assert.EndsWith(vbLf & vbLf & "第一行" & vbLf & "second line", Stored.Replace(vbCr, "").TrimEnd())

            ' An empty sender address makes SendMail fail with a message.
            Assert.False(Sys.SendMail("localhost", "user", "pass", "", "to@example.com", "t", "b"))
            Assert.NotEqual("", Sys.ErrMsg)
        Finally
            Server.Kill()
            ' Waiting for the killed server to exit frees port 25 before the next test.
            Server.WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub MyIndexGivesPinyinInitials()
        Assert.Equal("ZHRMGHG", Sys.MyIndex("中华人民共和国"))
        ' Only the Chinese character turns into its initial, and "1a" passes through unchanged.
        Assert.Equal("C1a", Sys.MyIndex("亍1a"))
    End Sub
End Class
