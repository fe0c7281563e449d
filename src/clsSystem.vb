''' <summary>
''' Gathers helper routines for a desktop program: reading and writing registry values, checking,
''' reading and writing files, launching the system regedit and regsvr32 tools, editing XML files as
''' tables, sending SMTP mail, and building an initial-letter index string from text. Most methods
''' that can fail catch the exception and return False, an empty string or Nothing, with the message
''' left in ErrMsg, so a caller checks the result first and reads ErrMsg only after a failure. Each
''' XML method loads the whole file into a DataSet, works on its first table and writes everything
''' back. MyIndex passes each character through GetOneIndex and, for two-byte characters,
''' GetGBCodeIndex.
''' </summary>
Public Class clsSystem
    ''' <summary>
    ''' Holds the message of the last failure for this instance. Most methods clear it on entry, but
    ''' DelFile, DelPath, InsertXML, DelXML and UpdateXML do not, so after those a message from an
    ''' earlier call can remain even when the call succeeds; read it only after a failed result.
    ''' </summary>
    Public ErrMsg As String
    ''' <summary>
    ''' 获取本机名
    ''' </summary>
    Public Function GetSysName() As String
        ' Environment.MachineName gives the NetBIOS name of the local computer; nothing here can
        ' fail, so ErrMsg is left alone.
        GetSysName = System.Environment.MachineName
    End Function

    ''' <summary>
    ''' Picks the registry hive for WriteReg, ReadReg and DeleteReg, each of which maps these five
    ''' values to the matching Registry root; any other number leaves the root key Nothing, so the
    ''' first call on it throws and the method reports failure through ErrMsg.
    ''' </summary>
    Public Enum RegMainKey
        ClassesRoot = 1
        CurrentUser = 2
        LocalMachine = 3
        Users = 4
        CurrentConfig = 5
    End Enum
    ''' <summary>
    ''' 写注册表
    ''' </summary>
    ''' <param name="MainKey">RegMainKey类型的参数</param>
    ''' <param name="SubKey">子项比如"SOFTWARE\microsoft\windows"</param>
    ''' <param name="KeyName">键名，比如"温度"</param>
    ''' <returns>返回True代表写入成功，False代表写入失败，ErrMsg属性中保存了错误信息</returns>
    Public Function WriteReg(ByVal MainKey As RegMainKey, ByVal SubKey As String, ByVal KeyName As String, ByVal KeyValue As String) As Boolean
        ErrMsg = ""

        Dim mReg As Microsoft.Win32.RegistryKey

        Select Case MainKey
            Case RegMainKey.ClassesRoot
                mReg = Microsoft.Win32.Registry.ClassesRoot
            Case RegMainKey.CurrentUser
                mReg = Microsoft.Win32.Registry.CurrentUser
            Case RegMainKey.LocalMachine
                mReg = Microsoft.Win32.Registry.LocalMachine
            Case RegMainKey.Users
                mReg = Microsoft.Win32.Registry.Users
            Case RegMainKey.CurrentConfig
                mReg = Microsoft.Win32.Registry.CurrentConfig
        End Select

        Dim mSubReg As Microsoft.Win32.RegistryKey
        Try
            ' CreateSubKey creates every missing level of the SubKey path, or opens the key if it
            ' already exists; that handle is closed straight away and the key is reopened with
            ' write access for SetValue.
            mSubReg = mReg.CreateSubKey(SubKey)
            mSubReg.Close()
            mSubReg = mReg.OpenSubKey(SubKey, True)
            ' KeyValue is a String, so it is stored as a string value, replacing any existing
            ' value of that name whatever its earlier type.
            mSubReg.SetValue(KeyName, KeyValue)
            mSubReg.Close()
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' 读取注册表
    ''' </summary>
    ''' <param name="MainKey">比如RegMainKey.LocalMachine</param>
    ''' <param name="SubKey">子项，比如"SOFTWARE\microsoft\windows"</param>
    ''' <param name="KeyName">键名，比如"温度"</param>
    ''' <returns>返回读取到的值，失败时返回空字符串，ErrMsg属性中保存了错误信息</returns>
    Public Function ReadReg(ByVal MainKey As RegMainKey, ByVal SubKey As String, ByVal KeyName As String) As String
        ErrMsg = ""
        Dim mReg As Microsoft.Win32.RegistryKey
        Select Case MainKey
            Case RegMainKey.ClassesRoot
                mReg = Microsoft.Win32.Registry.ClassesRoot
            Case RegMainKey.CurrentUser
                mReg = Microsoft.Win32.Registry.CurrentUser
            Case RegMainKey.LocalMachine
                mReg = Microsoft.Win32.Registry.LocalMachine
            Case RegMainKey.Users
                mReg = Microsoft.Win32.Registry.Users
            Case RegMainKey.CurrentConfig
                mReg = Microsoft.Win32.Registry.CurrentConfig
        End Select

        Dim mSubReg As Microsoft.Win32.RegistryKey
        Dim ReadKey As String = ""

        Try
            ' Opened read-only; if the key does not exist OpenSubKey returns Nothing and the next
            ' call on it throws, so a missing key ends in the Catch with ErrMsg set.
            mSubReg = mReg.OpenSubKey(SubKey, False)
            ' ReadKey, still empty, is the default GetValue returns when the value name is
            ' missing, so a missing value and an empty value both give an empty result with ErrMsg
            ' empty. Values of other types go through VB's implicit conversion to String, and one
            ' that cannot be converted throws into the Catch.
            ReadKey = mSubReg.GetValue(KeyName, ReadKey)
            mSubReg.Close()

            ReadReg = ReadKey
        Catch ex As Exception
            ErrMsg = ex.Message
            ReadReg = ""
        End Try
    End Function
    ''' <summary>
    ''' Chooses what DeleteReg removes under SubKey: the value named KeyName, the child key named
    ''' KeyName, or that child key with everything beneath it.
    ''' </summary>
    Public Enum RegXiangMu
        Value = 1
        SubKey = 2
        SubKeyTree = 3
    End Enum
    Public Function DeleteReg(ByVal MainKey As RegMainKey, ByVal SubKey As String, ByVal KeyName As String, ByVal XiangMu As RegXiangMu) As Boolean
        ErrMsg = ""

        Dim mReg As Microsoft.Win32.RegistryKey

        Select Case MainKey
            Case RegMainKey.ClassesRoot
                mReg = Microsoft.Win32.Registry.ClassesRoot
            Case RegMainKey.CurrentUser
                mReg = Microsoft.Win32.Registry.CurrentUser
            Case RegMainKey.LocalMachine
                mReg = Microsoft.Win32.Registry.LocalMachine
            Case RegMainKey.Users
                mReg = Microsoft.Win32.Registry.Users
            Case RegMainKey.CurrentConfig
                mReg = Microsoft.Win32.Registry.CurrentConfig
        End Select

        Dim mSubReg As Microsoft.Win32.RegistryKey
        Try
            ' Opened writable because each deletion below changes this key; a missing SubKey makes
            ' OpenSubKey return Nothing, and the following call on it throws into the Catch.
            mSubReg = mReg.OpenSubKey(SubKey, True)
            Select Case XiangMu
                Case RegXiangMu.Value
                    ' DeleteValue throws when KeyName is not a value of this key, so deleting a
                    ' value that is already gone returns False.
                    mSubReg.DeleteValue(KeyName)
                Case RegXiangMu.SubKey
                    ' DeleteSubKey throws if the child key is missing or still has child keys of
                    ' its own; the SubKeyTree choice removes the whole branch instead.
                    mSubReg.DeleteSubKey(KeyName)
                Case RegXiangMu.SubKeyTree
                    mSubReg.DeleteSubKeyTree(KeyName)
            End Select
            mSubReg.Close()
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 判断MS-Dos中文件是否存在
    ''' </summary>
    ''' <param name="PathName"></param>
    ''' <returns>返回True=存在 返回False=不存在</returns>
    Public Function isFileExist(ByVal PathName As String) As Boolean
        If PathName = "" Then Return False

        ' Dir returns the first name matching the pattern, or an empty string when none does, so a
        ' pattern with wildcards such as *.txt gives True when any matching file exists. With its
        ' default attribute filter Dir skips folders and hidden or system files, so those give
        ' False.
        If Dir(PathName) = "" Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    '''  从全路径文件中获取文件名称
    ''' </summary>
    ''' <param name="PathFile"></param>
    Public Function GetFileName(ByVal PathFile As String) As String
        If PathFile = "" Then Return ""
        ' Splits at the last backslash: "C:\Data\a.txt" gives "a.txt", a path ending in a
        ' backslash gives an empty string, and a name with no backslash comes back unchanged.
        ' Forward slashes are not treated as separators.
        If PathFile.IndexOf("\") < 0 Then Return PathFile
        Return PathFile.Substring(PathFile.LastIndexOf("\") + 1)
    End Function

    ''' <summary>
    ''' 获取全复制文件中的路径
    ''' </summary>
    ''' <param name="PathFile"></param>
    Public Function GetFilePath(ByVal PathFile As String) As String
        If PathFile = "" Then Return ""
        If PathFile.IndexOf("\") < 0 Then Return ""
        ' Keeps everything up to and including the last backslash, so "C:\Data\a.txt" gives
        ' "C:\Data\"; GetFileName returns the rest, and joining the two results rebuilds the
        ' input, also when there is no backslash.
        Return PathFile.Substring(0, PathFile.LastIndexOf("\") + 1)
    End Function

    ''' <summary>
    ''' Returns True when Str1 contains any comma-separated entry of Str2, so "abc" with "x,bc"
    ''' gives True. An empty entry, as in "a,,b" or a trailing comma, is found at index 0 and makes
    ''' the result True for any Str1.
    ''' </summary>
    Public Function IncludeStr(ByVal Str1 As String, ByVal Str2 As String) As Boolean
        Dim Str As String
        For Each Str In Str2.Split(",")
            If Str1.IndexOf(Str) >= 0 Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Walks the string one character at a time and returns True at the first character whose Asc
    ''' value is negative; such a value also sends a character down GetOneIndex's two-byte path. An
    ''' empty string gives False.
    ''' </summary>
    Public Function IncludeCHN(ByVal Str1 As String) As Boolean
        Dim i As Integer
        Dim EveryStr As String
        For i = 1 To Str1.Length
            EveryStr = Mid(Str1, i, 1)
            If Asc(EveryStr) < 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' 导入.reg文件并将原注册表备份
    ''' </summary>
    ''' <param name="RegFile">.reg文件的全路径</param>
    ''' <param name="BackFile">要备份到的全路径，如果不做备份，Backup可以为"",不能为空</param>
    Public Function RegeditFile(ByVal RegFile As String, ByVal BackFile As String) As Boolean
        ErrMsg = ""
        Try
            If BackFile <> "" Then
                ' Waits for the backup to finish, so it holds the registry from before the import.
                Shell("regedit /e """ & BackFile & """", AppWinStyle.MinimizedFocus, True)
            End If
            ' Started with Wait set to False, so the method returns as soon as regedit is
            ' launched; True means only that the launch worked, not that the import finished or
            ' succeeded.
            Shell("regedit """ & RegFile & """", AppWinStyle.MinimizedFocus, False)
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 创建文件，如果文件存在则覆盖
    ''' </summary>
    ''' <param name="FileName"></param>
    Public Function CreateFile(ByVal FileName As String) As Boolean
        ErrMsg = ""
        Try
            ' File.Create makes the file or truncates an existing one to zero length; closing the
            ' returned stream at once releases the handle so other code can open the file.
            System.IO.File.Create(FileName).Close()
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' 删除文件
    ''' </summary>
    ''' <param name="FileName"></param>
    Public Function DelFile(ByVal FileName As String) As Boolean
        Try
            ' File.Delete does not throw when the file is already absent, so a missing file still
            ' returns True; a missing folder in the path or a file in use gives False.
            System.IO.File.Delete(FileName)
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' 删除路径
    ''' </summary>
    ''' <param name="PathName"></param>
    ''' <param name="Flag">如果Flag=True则递归删除该路径下的文件，Flag=False不递归删除</param>
    Public Function DelPath(ByVal PathName As String, ByVal Flag As Boolean) As Boolean
        Try
            ' With Flag False, a folder that still holds files or subfolders makes
            ' Directory.Delete throw, so the method returns False and deletes nothing.
            System.IO.Directory.Delete(PathName, Flag)
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' 注册dll文件
    ''' </summary>
    ''' <param name="DllFile">dll文件的全路径</param>
    ''' <returns>返回Boolean</returns>
    Public Function Regsvr32(ByVal DllFile As String)
        ErrMsg = ""
        ' Checks with Dir first so a missing file is reported in ErrMsg without launching
        ' regsvr32.
        If Dir(DllFile) = "" Then
            ErrMsg = "文件【" & DllFile & "】不存在。"
            Return Nothing
        End If
        Try
            ' The /s switch suppresses regsvr32's message boxes, and Wait is False, so True means
            ' the tool was started, not that registration succeeded.
            Shell("regsvr32 /s """ & DllFile & """", AppWinStyle.MinimizedFocus, False)
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' 注册Dll文件
    ''' </summary>
    ''' <param name="DllFile">Dll文件的完全文件路径</param>
    ''' <param name="SavePath">将Dll文件复制到的目标路径，
    ''' 如如只注册DllFile，请使用Regsvr32函数</param>
    ''' <returns>返回Boolean</returns>
    Public Function RegsvrFile(ByVal DllFile As String, ByVal SavePath As String, ByVal BackPath As String, ByVal FanZHuCe As Boolean) As Boolean
        ErrMsg = ""
        ' With FanZHuCe True the other arguments are ignored: DllFile is unregistered in place
        ' with /u and the method returns without copying anything.
        If FanZHuCe = True Then
            Try
                Shell("regsvr32 /u """ & DllFile & """", AppWinStyle.MinimizedFocus, False)
                Return True
            Catch ex As Exception
                ErrMsg = ex.Message
                Return False
            End Try
        End If

        Dim FileName As String
        Dim BackFile As String
        Dim RegFile As String
        FileName = GetFileName(DllFile)
        ' With a SavePath, DllFile is first copied there, after any file of the same name is
        ' backed up into BackPath, and the copy is registered; with an empty SavePath the original
        ' file is registered where it is.
        If SavePath <> "" Then

            ' Appends a backslash unless the text after the last one is blank: "C:\Lib" becomes
            ' "C:\Lib\", while "C:\Lib\" stays as it is.
            If Trim(SavePath.Substring(SavePath.LastIndexOf("\") + 1)) <> "" Then
                SavePath = SavePath & "\"
            End If
            RegFile = SavePath & FileName
            ' The backup is taken before the copy below overwrites the target, and a failed backup
            ' returns before anything is copied or registered, so the old file is not replaced
            ' without a copy.
            If isFileExist(RegFile) = True Then
                ' An empty BackPath has no backslash, so Substring takes the whole empty string,
                ' no separator is added, and the backup lands under the bare file name, relative
                ' to the current directory.
                If Trim(BackPath.Substring(BackPath.LastIndexOf("\") + 1)) <> "" Then
                    BackPath = BackPath & "\"
                End If
                BackFile = BackPath & FileName
                Try
                    ' FileCopy overwrites a backup of the same name already in BackPath.
                    FileCopy(RegFile, BackFile)
                Catch ex As Exception
                    ErrMsg = "备份源文件错误。" & ex.Message
                    Return False
                End Try

            End If
            Try
                ' FileCopy replaces the file at RegFile; if the copy fails, nothing is registered.
                FileCopy(DllFile, RegFile)
            Catch ex As Exception
                ErrMsg = "复制文件失败。" & ex.Message
                Return False
            End Try

        Else
            RegFile = DllFile

        End If

        Try
            ' Registration is launched silently without waiting, as in Regsvr32, so True reports
            ' only a successful launch.
            Shell("regsvr32 /s """ & RegFile & """", AppWinStyle.MinimizedFocus, False)
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' 读取文本文件，
    ''' 读取成功返回True，不成功时ErrMsg属性返回错误信息
    ''' </summary>
    ''' <param name="TxtFile">文本文件的完全路径</param>
    ''' <param name="TxtString">要装载文件内容的数组，请使用ByRef参数传入。</param>
    ''' <returns>Boolean</returns>
    Public Function ReadTxtFile(ByVal TxtFile As String, ByRef TxtString As String()) As Boolean
        ErrMsg = ""
        Dim sStream As System.IO.FileStream
        Try
            ' FileMode.Open requires the file to exist, and this constructor asks for read and
            ' write access, so a missing, locked or read-only file returns False before any reader
            ' is created.
            sStream = New System.IO.FileStream(TxtFile, IO.FileMode.Open)
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
        ' Encoding.Default is the system ANSI code page, so the file is decoded in that encoding;
        ' a byte-order mark at the start still switches the reader to the encoding it names.
        Dim sReader As New System.IO.StreamReader(sStream, System.Text.Encoding.Default)
        Dim EveryRow As String
        Try
            EveryRow = sReader.ReadLine
            While Not EveryRow Is Nothing
                ' Each line grows the array by one and is stored at its new last index, so lines
                ' are appended after whatever TxtString already holds. Pass an empty array, whose
                ' UBound is -1, to receive only the file's lines; a Nothing array makes UBound
                ' throw and the method returns False.
                ReDim Preserve TxtString(UBound(TxtString) + 1)
                TxtString(UBound(TxtString)) = EveryRow
                EveryRow = sReader.ReadLine
            End While
            sReader.Close()
            sStream.Close()
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            sReader.Close()
            sStream.Close()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' 读取Bin文件，
    ''' 读取成功返回True，不成功时ErrMsg属性返回错误信息
    ''' </summary>
    ''' <param name="TxtFile">bin文件的完全路径</param>
    ''' <param name="TxtString">要装载文件内容的数组，请使用ByRef参数传入。</param>
    ''' <returns>Boolean</returns>
    Public Function ReadBinFile(ByVal TxtFile As String, ByRef TxtString As String()) As Boolean
        ErrMsg = ""
        Dim sStream As System.IO.FileStream
        Try
            sStream = New System.IO.FileStream(TxtFile, IO.FileMode.Open)
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
        ' Same as ReadTxtFile except the text is decoded as UTF-16 little-endian unless a
        ' byte-order mark names another encoding; the array rules are the same.
        Dim sReader As New System.IO.StreamReader(sStream, System.Text.Encoding.Unicode)
        Dim EveryRow As String
        Try
            EveryRow = sReader.ReadLine
            While Not EveryRow Is Nothing
                ReDim Preserve TxtString(UBound(TxtString) + 1)
                TxtString(UBound(TxtString)) = EveryRow
                EveryRow = sReader.ReadLine
            End While
            sReader.Close()
            sStream.Close()
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            sReader.Close()
            sStream.Close()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' 写文本文件，成功返回True，失败则返回False
    ''' </summary>
    ''' <param name="TxtFile">文本文件的完全路径</param>
    ''' <param name="TxtString"></param>
    ''' <returns>Boolean</returns>
    Public Function WriteTxtFile(ByVal TxtFile As String, ByVal TxtString As String()) As Boolean
        ErrMsg = ""
        Dim sStream As System.IO.FileStream
        Dim sWriter As System.IO.StreamWriter
        Try
            ' FileMode.Create makes a new file or truncates an existing one, so the previous
            ' contents are replaced.
            sStream = New System.IO.FileStream(TxtFile, IO.FileMode.Create)
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
        ' Written in the system ANSI code page, the same encoding ReadTxtFile reads.
        sWriter = New System.IO.StreamWriter(sStream, System.Text.Encoding.Default)
        Try
            Dim EveryRow As String
            ' Each element becomes one line followed by a line break, the last one included; a
            ' Nothing element writes an empty line, and a Nothing array throws into the Catch.
            For Each EveryRow In TxtString
                sWriter.WriteLine(EveryRow)
            Next
            sWriter.Close()
            sStream.Close()
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            sWriter.Close()
            sStream.Close()
            Return False
        End Try

    End Function
    ''' <param name="Str"></param>
    ''' <param name="SubStr"></param>
    ''' <param name="Opt">1 或者 0,
    ''' Opt=1,返回Str=Subtr后面的字符，
    ''' Opt=0，返回SubStr前面的字符</param>
    Public Function GetSubString(ByVal Str As String, ByVal SubStr As String, ByVal Opt As Integer) As String
        If Str = "" Then Return ""
        '如果Str中不包含SubStr，则返回原始字符
        If Str.IndexOf(SubStr) < 0 Then Return Str
        ' Only the first occurrence of SubStr is used: with Str "a=b=c" and SubStr "=", Opt 0
        ' gives "a" and Opt 1 gives "b=c". An empty SubStr is found at index 0, so Opt 0 gives an
        ' empty string and Opt 1 returns Str.
        Select Case Opt
            Case 0
                Return Str.Substring(0, Str.IndexOf(SubStr))
            Case 1
                Return Str.Substring(Str.IndexOf(SubStr) + SubStr.Length)
        End Select
    End Function
    Public Function GetWinVersion() As String
        Dim WinVer As String = System.Environment.OSVersion.ToString
        ' OSVersion.ToString gives text such as "Microsoft Windows NT 5.1.2600 Service Pack 2";
        ' the check looks only at the version number, not at the service pack part.
        If WinVer.IndexOf("Windows NT 5.1") >= 0 Then Return "WinXPsp2"
    End Function
    ''' <summary>
    ''' Selects which folder GetTeSHuPath returns; each result ends with a backslash, so a file name
    ''' can be appended directly.
    ''' </summary>
    Public Enum SysPath
        boot = 1          '获取Boot盘,包括结尾的\号
        ProgramFiles = 2  '获取Program Files目录,包括结尾的\号
        System = 3        '获取Windows\system32目录,包括结尾的\号
        TongSetup = 4     'UfSetup安装目录,包括结尾的\号
        UfComSQL = 5      'UfComsql盘路径,包括结尾的\号
    End Enum
    Public Function GetTeSHuPath(ByVal TeSHuPath As SysPath) As String
        Select Case TeSHuPath
            Case SysPath.boot
                GetTeSHuPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System) '返回\system32.
                ' Keeps the system folder through its first backslash, so "C:\Windows\system32"
                ' gives the drive root "C:\".
                GetTeSHuPath = GetTeSHuPath.Substring(0, GetTeSHuPath.IndexOf("\") + 1)
            Case SysPath.ProgramFiles
                GetTeSHuPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles) & "\"
            Case SysPath.System
                GetTeSHuPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System) & "\"
            Case SysPath.TongSetup
                ' Reads a string from a fixed key under LocalMachine through ReadReg; if the read
                ' fails, ReadReg returns an empty string, the result is just "\" and ErrMsg holds
                ' the reason, while a missing value also gives "\" but leaves ErrMsg empty.
                GetTeSHuPath = ReadReg(RegMainKey.LocalMachine, "SOFTWARE\UFSoft\UF2000\2.0\Install\CurrentInst", "UFOCONFIGFILE") & "\"
            Case SysPath.UfComSQL
                GetTeSHuPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System) & "\ufcomsql\"
        End Select
    End Function
    ''' <summary>
    ''' 往XML文件里插入一条记录
    ''' </summary>
    ''' <param name="XMLFile">XML文件的全称</param>
    ''' <param name="Values">Values必须是一个与XML文件的列数相等的数组</param>
    ''' <returns>Boolean</returns>
    Public Function InsertXML(ByVal XMLFile As String, ByVal Values As String()) As Boolean
        ' A missing file is reported here with its path rather than through a ReadXml exception.
        If Dir(XMLFile) = "" Then
            ErrMsg = "文件[ " & XMLFile & " ]不存在"
            Return False
        End If

        Dim XMLDs As New DataSet
        Try
            ' ReadXml infers tables and columns from the file's elements; this method and the
            ' other XML methods act on Tables(0), the first table found.
            XMLDs.ReadXml(XMLFile)
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try

        ' Values fill the columns in column order: with fewer values the remaining columns take
        ' their default, DBNull unless the schema gives one, and more values than columns make
        ' Rows.Add throw.
        XMLDs.Tables(0).Rows.Add(Values)
        Try
            ' WriteXml rewrites the whole file from the DataSet, so every table read from it is
            ' written back, not only the changed one.
            XMLDs.WriteXml(XMLFile)
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' 删除XML文档中的一行记录，如果Where包含多条记录，
    ''' 则删除第一条满足条件的记录
    ''' </summary>
    ''' <param name="XMLFile">XML文件的全路径</param>
    ''' <param name="Where">条件语句，比如 [编号]='0002' and [密码]='123'</param>
    ''' <returns>Boolean</returns>
    Public Function DelXML(ByVal XMLFile As String, ByVal Where As String) As Boolean
        If Dir(XMLFile) = "" Then
            ErrMsg = "文件[ " & XMLFile & " ]不存在。"
            Return False
        End If

        Dim XMLDs As New DataSet
        Try
            XMLDs.ReadXml(XMLFile)
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
        Dim FoundRows As DataRow()

        ' Where is a DataTable.Select filter; columns inferred from XML hold strings, so values
        ' are compared as quoted text.
        FoundRows = XMLDs.Tables(0).Select(Where)
        ' GetUpperBound(0) of an empty result is -1, so when no row matches nothing is written and
        ' False is returned.
        If FoundRows.GetUpperBound(0) = -1 Then
            ErrMsg = "没有找到需要删除的值。"
            Return False
        End If

        ' Rows.Remove takes the row out of the table at once instead of marking it deleted, so the
        ' WriteXml below leaves it out; only the first match goes even when Where selects several
        ' rows.
        XMLDs.Tables(0).Rows.Remove(FoundRows(0))
        Try
            XMLDs.WriteXml(XMLFile)
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 修改XML中的符合条件的第一行数据
    ''' </summary>
    ''' <param name="XMLFile">XML文件的全路径</param>
    ''' <param name="Values">包含新值的数组</param>
    ''' <param name="Where">条件语句，比如 [编号]='0002' and [密码]='123'</param>
    Public Function UpdateXML(ByVal XMLFile As String, ByVal Values As String(), ByVal Where As String) As Boolean

        If Dir(XMLFile) = "" Then
            ErrMsg = "文件[ " & XMLFile & " ]不存在"
            Return False
        End If
        Dim FoundRows As DataRow()
        Dim i As Integer
        Dim XMLDs As New DataSet
        Try
            XMLDs.ReadXml(XMLFile)
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
        FoundRows = XMLDs.Tables(0).Select(Where)
        If FoundRows.GetUpperBound(0) = -1 Then
            ErrMsg = "没有得到任何值"
            Return False
        End If

        ' Values are copied by position into columns 0, 1, 2 and so on of the first matching row
        ' only. With three values in a five-column table, columns 3 and 4 keep their old contents;
        ' more values than columns throws.
        For i = 0 To Values.GetUpperBound(0)
            FoundRows(0)(i) = Values(i)
        Next

        Try
            XMLDs.WriteXml(XMLFile)
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' 从XML文件中返回DS数据集
    ''' </summary>
    ''' <param name="XMLFile">XML文件的全路径</param>
    ''' <returns>返回DataSet</returns>
    Public Function GetDSFromXML(ByVal XMLFile As String) As DataSet
        ErrMsg = ""
        If Dir(XMLFile) = "" Then
            ErrMsg = "文件[ " & XMLFile & " ]不存在"
            Return Nothing
        End If

        Dim XMLDs As New DataSet
        Try
            XMLDs.ReadXml(XMLFile)
            ' On success the caller gets a new DataSet; on failure it gets Nothing with ErrMsg
            ' set, so check for Nothing before use.
            Return XMLDs
        Catch ex As Exception
            ErrMsg = ex.Message
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' 从XML文件里返回制定列的内容的字符串
    ''' </summary>
    ''' <param name="XMLFile">XML文件的全路径</param>
    ''' <param name="Where">条件语句，比如 [编号]='0002' and [密码]='123'</param>
    ''' <param name="ColName">希望得到值得列名称</param>
    ''' <param name="Value">传递的参数，要求使用ByRef，返回得到的列内容</param>
    Public Function ReadXML(ByVal XMLFile As String, ByVal Where As String, ByVal ColName As String, ByRef Value As String) As Boolean
        ErrMsg = ""
        If Dir(XMLFile) = "" Then
            ErrMsg = "文件[ " & XMLFile & " ]不存在"
            Return False
        End If

        Dim XMLDs As New DataSet
        Try
            XMLDs.ReadXml(XMLFile)
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
        Dim FoundRows As DataRow()

        FoundRows = XMLDs.Tables(0).Select(Where)
        If FoundRows.GetUpperBound(0) = -1 Then
            ErrMsg = "没有得到任何值"
            Return False
        End If
        ' ToString turns a DBNull cell into an empty string, so an empty column and an element
        ' missing from that row read the same. Value is assigned only here, so on a False result
        ' it keeps what the caller passed in.
        Value = FoundRows(0)(ColName).ToString
        Return True
    End Function

    Public Function SendMail(ByVal mSmtp As String, ByVal mUser As String, ByVal mPass As String, ByVal mFrom As String, ByVal mTo As String, ByVal mTitle As String, ByVal mBody As String) As Boolean
        ErrMsg = ""
        Dim mMsg As New System.Web.Mail.MailMessage
        ' SmtpServer is a shared property of SmtpMail, so setting it here changes the server for
        ' every later SmtpMail.Send in the process, not just this message.
        System.Web.Mail.SmtpMail.SmtpServer = mSmtp
        ' These three CDO configuration fields turn on basic SMTP authentication (value 1) and
        ' supply the user name and password sent to the server.
        mMsg.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "1")
        mMsg.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", mUser)
        mMsg.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", mPass)
        mMsg.From = mFrom
        mMsg.To = mTo
        mMsg.Subject = mTitle
        mMsg.Body = mBody
        Try
            ' Send delivers synchronously; a refused login, a bad address or an unreachable server
            ' surfaces here as an exception and returns False with ErrMsg set.
            System.Web.Mail.SmtpMail.Send(mMsg)
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
    End Function

#Region "首字母索引"

    ''' <summary>
    ''' Returns a character with an Asc value from 0 to 255, such as a letter or digit, unchanged,
    ''' and turns any other character into its initial letter through GetGBCodeIndex.
    ''' </summary>
    Private Function GetOneIndex(ByVal OneIndexTxt As String) As String

        Dim AscCode As Integer

        AscCode = Asc(OneIndexTxt)

        If AscCode >= 0 And AscCode < 256 Then

            GetOneIndex = OneIndexTxt

        Else

            ' For a negative Asc value, adding 65536 gives the high and low bytes; 160 is taken
            ' from each and the two differences, formatted to two digits, are joined into a
            ' four-digit code. For Asc -12079: 53457 \ 256 = 208 and 53457 Mod 256 = 209, giving
            ' "48" and "49", so GBCode 4849, which maps to X.
            GetOneIndex = GetGBCodeIndex(CInt(Format((AscCode + 65536) \ 256 - 160, "00") & Format(Math.Abs((AscCode + 65536) Mod 256 - 160), "00")))

        End If

    End Function

    ''' <summary>
    ''' Maps a four-digit code from GetOneIndex to an upper-case initial: codes below 5601 go
    ''' through the letter ranges below, and codes from 5601 to 8794 through a lookup string.
    ''' </summary>
    Private Function GetGBCodeIndex(ByVal GBCode As Integer) As String

        ' Each range includes its lower bound and excludes its upper bound, except Z, which
        ' includes 5589. The ranges do not overlap, so their order does not matter. A code outside
        ' every range, such as 5590 to 5600, leaves GetGBCodeIndex as Nothing, so that character
        ' adds nothing to the index. No range yields I, U or V.
        If GBCode >= 1601 And GBCode < 1637 Then GetGBCodeIndex = "A"
        If GBCode >= 1637 And GBCode < 1833 Then GetGBCodeIndex = "B"
        If GBCode >= 1833 And GBCode < 2078 Then GetGBCodeIndex = "C"
        If GBCode >= 2078 And GBCode < 2274 Then GetGBCodeIndex = "D"
        If GBCode >= 2274 And GBCode < 2302 Then GetGBCodeIndex = "E"
        If GBCode >= 2302 And GBCode < 2433 Then GetGBCodeIndex = "F"
        If GBCode >= 2433 And GBCode < 2594 Then GetGBCodeIndex = "G"
        If GBCode >= 2594 And GBCode < 2787 Then GetGBCodeIndex = "H"
        If GBCode >= 2787 And GBCode < 3106 Then GetGBCodeIndex = "J"
        If GBCode >= 3106 And GBCode < 3212 Then GetGBCodeIndex = "K"
        If GBCode >= 3212 And GBCode < 3472 Then GetGBCodeIndex = "L"
        If GBCode >= 3472 And GBCode < 3635 Then GetGBCodeIndex = "M"
        If GBCode >= 3635 And GBCode < 3722 Then GetGBCodeIndex = "N"
        If GBCode >= 3722 And GBCode < 3730 Then GetGBCodeIndex = "O"
        If GBCode >= 3730 And GBCode < 3858 Then GetGBCodeIndex = "P"
        If GBCode >= 3858 And GBCode < 4027 Then GetGBCodeIndex = "Q"
        If GBCode >= 4027 And GBCode < 4086 Then GetGBCodeIndex = "R"
        If GBCode >= 4086 And GBCode < 4390 Then GetGBCodeIndex = "S"
        If GBCode >= 4390 And GBCode < 4558 Then GetGBCodeIndex = "T"
        If GBCode >= 4558 And GBCode < 4684 Then GetGBCodeIndex = "W"
        If GBCode >= 4684 And GBCode < 4925 Then GetGBCodeIndex = "X"
        If GBCode >= 4925 And GBCode < 5249 Then GetGBCodeIndex = "Y"
        If GBCode >= 5249 And GBCode <= 5589 Then GetGBCodeIndex = "Z"
        ' Codes in this range are looked up in PinYin_Table, which holds 94 entries for each
        ' hundred, starting at 56.
        If GBCode >= 5601 And GBCode <= 8794 Then

            Const PinYin_Table As String = "cjwgnspgcenegypbtwxzdxykygtpjnmjqmbsgzscyjsyyfpggbzgydywjkgaljswkbjqhyjwpdzlsgmrybywwccgznkydgttngjeyekzydcjnmcylqlypyqbqrpzslwbdgkjfyxjwcltbncxjjjjcxdtqsqzycdxxhgckbphffsspybgmxjbbyglbhlssmzmpjhsojnghdzcdklgjhsgqzhxqgkezzwymcscjnyetxadzpmdssmzjjqjyzcjjfwqjbdzbjgdnzcbwhgxhqkmwfbpbqdtjjzkqhylcgxfptyjyyzpsjlfchmqshgmmxsxjpkdcmbbqbefsjwhwwgckpylqbgldlcctnmaeddksjngkcsgxlhzaybdbtsdkdylhgymylcxpycjndqjwxqxfyyfjlejbzrwccqhqcsbzkymgplbmcrqcflnymyqmsqtrbcjthztqfrxchxmcjcjlxqgjmshzkbswxemdlckfsydsglycjjssjnqbjctyhbftdcyjdgwyghqfrxwckqkxebpdjpxjqsrmebwgjlbjslyysmdxlclqkxlhtjrjjmbjhxhwywcbhtrxxglhjhfbmgykldyxzpplggpmtcbbajjzyljtyanjgbjflqgdzyqcaxbkclecjsznslyzhlxlzcghbxzhznytdsbcjkdlzayffydlabbgqszkggldndnyskjshdlxxbcghxyggdjmmzngmmccgwzszxsjbznmlzdthcqydbdllscddnlkjyhjsycjlkohqasdhnhcsgaehdaashtcplcpqybsdmpjlpcjaqlcdhjjasprchngjnlhlyyqyhwzpnccgwwmzffjqqqqxxaclbhkdjxdgmmydjxzllsygxgkjrywzwyclzmcsjzldbndcfcxyhlschycjqppqagmnyxpfrkssbjlyxyjjglnscmhcwwmnzjjlhmhchsyppttxrycsxbyhcsmxjsxnbwgpxxtaybgajcxlypdccwqocwkccsbnhcpdyznbcyytyckskybsqkkytqqxfcwchcwkelcqbsqyjqcclmthsywhmktlkjlychwheqjhtjhppqpqscfymmcmgbmhglgsllysdllljpchmjhwljcyhzjxhdxjlhxrswlwzjcbxmhzqxsdzpmgfcsglsdymjshxpjxomyqknmyblrthbcftpmgyxlchlhlzylxgsssscclsldclepbhshxyyfhbmgdfycnjqwlqhjjcywjztejjdhfblqxtqkwhdchqxagtlxljxmsljhdzkzjecxjcjnmbbjcsfywkbjzghysdcpqyrsljpclpwxsdwejbjcbcnaytmgmbapclyqbclzxcbnmsggfnzjjbzsfqyndxhpcqkzczwalsbccjxpozgwkybsgxfcfcdkhjbstlqfsgdslqwzkxtmhsbgzhjcrglyjbpmljsxlcjqqhzmjczydjwbmjklddpmjegxyhylxhlqyqhkycwcjmyhxnatjhyccxzpcqlbzwwwtwbqcmlbmynjcccxbbsnzzljpljxyztzlgcldcklyrzzgqtgjhhgjljaxfgfjzslcfdqzlclgjdjcsnclljpjqdcclcjxmyzftsxgcgsbrzxjqqcczhgyjdjqqlzxjyldlbcyamcstylbdjbyregklzdzhldszchznwczcllwjqjjjkdgjcolbbzppglghtgzcygezmycnqcycyhbhgxkamtxyxnbskyzzgjzlqjdfcjxdygjqjjpmgwgjjjpkjsbgbmmcjssclpqpdxcdyykypcjddyygywchjrtgcnyqldkljczzgzccjgdyksgpzmdlcphnjafyzdjcnmwescsglbtzcgmsdllyxqsxsbljsbbsgghfjlwpmzjnlyywdqshzxtyywhmcyhywdbxbtlmswyyfsbjcbdxxlhjhfpsxzqhfzmqcztqcxzxrdkdjhnnyzqqfnqdmmgnydxmjgdhcdycbffallztdltfkmxqzdngeqdbdczjdxbzgsqqddjcmbkxffxmkdmcsychzcmljdjynhprsjmkmpcklgdbqtfzswtfgglyplljzhgjjgypzltcsmcnbtjbhfkdhbyzgkpbbymtdlsxsbnpdkleycjnycdykzddhqgsdzsctarlltkzlgecllkjljjaqnbdggghfjtzqjsecshalqfmmgjnlyjbbtmlycxdcjpldlpcqdhsycbzsckbzmsljflhrbjsnbrgjhxpdgdjybzgdlgcsezgxlblgyxtwmabchecmwyjyzlljjshlgndjlslygkdzpzxjyyzlpcxszfgwyydlyhcljscmbjhblyjlycblydpdqysxktbytdkdxjypcnrjmfdjgklccjbctbjddbblblcdqrppxjcglzcshltoljnmdddlngkaqakgjgyhheznmshrphqqjchgmfprxcjgdychghlyrzqlcngjnzsqdkqjymszswlcfqjqxgbggxmdjwlmcrnfkkfsyyljbmqammmycctbshcptxxzzsmphfshmclmldjfyqxsdyjdjjzzhqpdszglssjbckbxyqzjsgpsxjzqznqtbdkwxjkhhgflbcsmdldgdzdblzkycqnncsybzbfglzzxswmsccmqnjqsbdqsjtxxmbldxcclzshzcxrqjgjylxzfjphymzqqydfqjjlcznzjcdgzygcdxmzysctlkphtxhtlbjxjlxscdqccbbqjfqzfsltjbtkqbsxjjljchczdbzjdczjccprnlqcgpfczlclcxzdmxmphgsgzgszzqjxlwtjpfsyaslcjbtckwcwmytcsjjljcqlwzmalbxyfbpnlschtgjwejjxxglljstgshjqlzfkcgnndszfdeqfhbsaqdgylbxmmygszldydjmjjrgbjgkgdhgkblgkbdmbylxwcxyttybkmrjjzxqjbhlmhmjjzmqasldcyxyqdlqcafywyxqhz"

            ' The first two digits pick a block of 94 characters and the last two a 1-based place
            ' inside it: 5601 reads character 1, 5694 character 94 and 5701 character 95; UCase
            ' makes the letter match the upper-case range results.
            GetGBCodeIndex = UCase(Mid(PinYin_Table, (GBCode \ 100 - 56) * 94 + GBCode Mod 100, 1))

        End If

    End Function
    ''' <summary>
    ''' Builds the index by appending each character's initial in turn, so "ab" followed by one
    ''' two-byte character gives "ab" plus that character's letter. The result starts as Nothing,
    ''' and joining Nothing with a string gives the string; an empty IndexTxt returns Nothing, and a
    ''' character with no mapped letter adds nothing.
    ''' </summary>
    Public Function MyIndex(ByVal IndexTxt As String) As String

        Dim i As Integer

        For i = 1 To IndexTxt.Length

            MyIndex = MyIndex & GetOneIndex(Mid(IndexTxt, i, 1))

        Next

    End Function
#End Region
End Class
