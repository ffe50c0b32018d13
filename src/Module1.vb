Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.MyServices.FileSystemProxy


Module Module1


    Public sAppStart As String = ""
    Public sUserPath As String = ""
    ''' <summary>
    ''' Product number that picks the version file in Check2Upgrade, e.g. 2 gives Ver2.txt.
    ''' </summary>
    Public iProductType As Integer = 0
    Public sDesk As String = ""
    ''' <summary>
    ''' Check2Upgrade overwrites or creates this file with the downloaded executable.
    ''' </summary>
    Public sTarget As String = "" '某款发票税控软件执行文件的目标路径及文件名
    Public sPath365 As String = "" 'bravaLix客户端安装路径
    Private sProd As String = ""
    Private sVer As String = ""
    Private nCounter As Integer = 0
    Public sPath4Sys As String '电脑系统设置信息目录路径。2019-12-16
    ''' <summary>
    ''' Check2Upgrade keeps the Ver file and the temporary .bak download in this folder.
    ''' </summary>
    Public sPath4DB As String '本工具使用的数据目录。2019-12-16

    ''' <summary>
    ''' Serves both as the process name checked before upgrading and as the base name of the
    ''' downloaded file, which is appended to sAppURL with .exe.
    ''' </summary>
    Public sAppType As String = ""
    Public sAppName As String = ""
    Public sAppFolder As String = "" '税控软件工具的子目录
    ''' <summary>
    ''' Joined directly to sAppType and .exe, so it must carry its own trailing separator.
    ''' </summary>
    Public sAppURL As String = "" '下载升级文件的网络地址
    ''' <summary>
    ''' Written by FindExistingProcess and read by Check2Upgrade to kill the running program.
    ''' </summary>
    Public iProcessID As Integer = 0

    Public iTogether As Short = 0 '是否需要同时跟随eTax365客户端一起升级
    Public iWithD As Short = 0 '是否需要同时至少升级D4
    Public iWith365 As Short = 0 '是否至少升级eTax365
    Public iStep As Integer = 0 '步骤
    Public sFixedDrives As String = "" '电脑的固定磁盘代号清单

    ''' <summary>
    ''' 获取浏览器的设置。2019-12-18
    ''' </summary>
    ''' <param name="sItem">要取设置的项目</param>
    ''' <returns>固定1个字段，通常不含@@。若无有效信息，返回空值</returns>
    Public Function GetQFSettings(ByVal sItem As String, Optional ByVal iUserType As Short = 0) As String
        ' A blank item returns an empty string before the file is opened.
        If sItem.Trim.Length < 1 Then Return ""
        Dim sSettingfile As String = sUserPath & "\Dorvera.tbl"
        If My.Computer.FileSystem.FileExists(sSettingfile) Then
            ' No QID column is added, so Item is column 0 and is the primary key that Rows.Find
            ' searches; "@@" makes both columns strings.
            Dim dt As DataTable = MakeMyTable("Dorvera", 0, "Item,F1", "@@", False, False, ",")
            ' The file is loaded into this fixed Item/F1 schema, the same one SaveQFSettings
            ' writes.
            dt.ReadXml(sSettingfile)
            If dt.Rows.Count < 1 Then Return ""
            Dim v As String
            Dim dr As DataRow = dt.Rows.Find(sItem)
            If dr Is Nothing Then
                v = ""
            Else
                ' A stored row with no value reads back as an empty string, the same as a missing
                ' item.
                If IsDBNull(dr.Item(1)) Then
                    v = ""
                Else
                    v = dr.Item(1)
                End If
            End If

            dt.Dispose()
            Return v
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' 保存eTax365浏览器的设置。2019-12-18
    ''' </summary>
    ''' <param name="sItem">要存储设置的项目名称</param>
    ''' <param name="sDesc">相应的值，通常固定1个字段</param>
    ''' <returns>成功返回true</returns>
    Public Function SaveQFSettings(ByVal sItem As String, ByVal sDesc As String, Optional ByVal iUserType As Short = 0) As Boolean
        ' A blank item is rejected without reading or writing the file.
        If sItem.Trim.Length < 1 Then Return False
        Dim sSettingfile As String = sUserPath & "\Dorvera.tbl"
        Dim d1 As DataTable = MakeMyTable("Dorvera", 0, "Item,F1", "@@", False, False, ",")
        ' Existing rows are loaded first so that writing back keeps every other item; without a
        ' file the table starts empty.
        If My.Computer.FileSystem.FileExists(sSettingfile) Then d1.ReadXml(sSettingfile)

        Dim dr As DataRow
        Dim iFound As Integer = 0
        With d1
            If .Rows.Count > 0 Then
                dr = .Rows.Find(sItem)
                If Not dr Is Nothing Then
                    ' The file is rewritten only when the stored value differs; an equal value
                    ' leaves it untouched but still counts as found.
                    If Not Object.Equals(dr.Item(1), sDesc) Then
                        dr.Item(1) = sDesc
                        .AcceptChanges()
                        .WriteXml(sSettingfile)
                    End If
                    iFound = 1
                End If
            End If
            ' A new item is appended and the whole table is written out, creating the file if
            ' needed.
            If iFound = 0 Then
                dr = .NewRow
                dr.Item(0) = sItem
                dr.Item(1) = sDesc
                .Rows.Add(dr)
                .AcceptChanges()
                .WriteXml(sSettingfile)
                iFound = 1
            End If
            .Dispose()
        End With

        ' iFound is 1 on both paths above, so reaching this point always gives True; read and
        ' write errors are not caught and reach the caller.
        If iFound > 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    '功能描述：根据传入的表名称,关键字所在字段位置，字段名清单，数据类型，是否自动加入QID进行构建一个自定义内存表
    '参数：TableName----希望构造的DataTable类对象的名称
    '    PKeyIndex----关键字在字段中的位置,从零开始；小于０时保留空关键字
    '    sFieldNames----构造该表字段列名清单
    '    sDataType----各字段的数据类型（若有）
    '    blnAutoID----QID字段是否自动递增，默认不使用
    '    blnQID----是否需要自动加入QID字段，默认需要
    '返回:一个数据表
    Public Function MakeMyTable(ByVal TableName As String,
                         ByVal PKeyIndex As Integer,
                         ByVal sFieldNames As String,
                         Optional ByVal sDataType As String = "@",
                         Optional ByVal blnAutoID As Boolean = False,
                         Optional ByVal blnQID As Boolean = True,
                         Optional ByVal sDelimiter As String = ",") As DataTable
        Dim i As Integer = 0

        Dim dt As New DataTable(TableName)
        Dim dcol As DataColumn
        ' The QID column goes first, so every later index counts it, PKeyIndex included: with
        ' blnQID True and "Item,F1", index 1 is Item.
        If blnQID Then
            dcol = New DataColumn
            With dcol
                .DataType = Type.GetType("System.Int32")
                .ColumnName = "QID"
                .ReadOnly = blnAutoID
                .Unique = blnAutoID
                .AutoIncrement = blnAutoID
            End With
            dt.Columns.Add(dcol)
        End If
        If String.IsNullOrEmpty(sFieldNames) Then sFieldNames = "Item" & sDelimiter & "F1"
        Dim TList() As String = sFieldNames.Split(sDelimiter)
        Dim j As Integer = 0
        If Not String.IsNullOrEmpty(sDataType) Then j = sDataType.Length
        Dim c As Char

        ' A single type code applies to every column, e.g. "#" makes all fields Int32.
        If j = 1 Then c = sDataType
        Dim icount As Integer
        icount = UBound(TList)
        For i = 0 To icount
            ' A blank name creates no column but still uses up a position, so "A,,B" with codes
            ' "@#." gives A as String and B as Double.
            If TList(i).Length > 0 Then
                dcol = New DataColumn
                With dcol
                    If j > 0 Then
                        Try
                            ' With several codes, the i-th character types the i-th field, and
                            ' fields past the end of the codes become strings: "@#" on "A,B,C"
                            ' gives String, Int32, String.
                            If j > 1 Then
                                If i < j Then
                                    c = sDataType.Substring(i, 1)
                                Else
                                    c = "@"
                                End If
                            End If
                            ' Int32, Double and Boolean get defaults of 0 or False; dates and
                            ' strings get none, and an unknown code falls back to String.
                            Select Case c
                                Case "0", "@", "G"
                                    .DataType = Type.GetType("System.String")
                                Case "#", "1"
                                    .DataType = Type.GetType("System.Int32")
                                    .DefaultValue = 0
                                Case ".", "2"
                                    .DataType = Type.GetType("System.Double")
                                    .DefaultValue = 0
                                Case "5", "B"
                                    .DataType = Type.GetType("System.Boolean")
                                    .DefaultValue = False
                                Case "3", "D", "M", "Y"
                                    .DataType = Type.GetType("System.DateTime")
                                Case Else
                                    .DataType = Type.GetType("System.String")
                            End Select
                        Catch ex As Exception
                            .DataType = Type.GetType("System.String")
                        End Try
                    Else
                        .DataType = Type.GetType("System.String")
                    End If

                    .ColumnName = TList(i).Trim
                    .ReadOnly = False
                    .Unique = False
                End With
                dt.Columns.Add(dcol)
            End If
        Next

        ' Any PKeyIndex of 0 or more makes that single column the key that Rows.Find and duplicate
        ' checks use; a negative index leaves the table without a key.
        If PKeyIndex > -1 Then
            Dim pk(0) As DataColumn
            pk(0) = dt.Columns(PKeyIndex)
            dt.PrimaryKey = pk
        End If
        Return dt
    End Function

    '设置主键。0为成功，1为重复
    Public Function SetPrimaryKey(ByRef dt As DataTable, Optional ByVal PKeyIndex As Integer = 0, Optional ByVal blnShow As Boolean = True) As Integer
        ' Setting the key fails on duplicate or null values or a bad index; any such exception
        ' gives 1, with a message box unless blnShow is False.
        Dim pk(0) As DataColumn
        Try
            pk(0) = dt.Columns(PKeyIndex)
            dt.PrimaryKey = pk
            Return 0
        Catch ex As Exception
            If blnShow Then MsgBox("数据表的关键字列有重复值,", MsgBoxStyle.Critical)
            Return 1
        End Try
    End Function

    Public Function GetProcessIDof(sKeyWord As String) As Integer
        Dim p() As Process
        ' GetProcessesByName takes the name without .exe; with several matches the loop keeps the
        ' Id of the last one in the array, and 0 means none.
        p = Process.GetProcessesByName(sKeyWord)
        If p.Length = 0 Then Return 0
        Dim i As Integer = 0
        For Each P1 As Process In p
            i = P1.Id
        Next
        Return i
    End Function

    Public Function GetFixedDrivesList() As String
        Dim sDrives As String = ""
        Dim dr As ObjectModel.ReadOnlyCollection(Of System.IO.DriveInfo)
        dr = My.Computer.FileSystem.Drives
        For i As Integer = 0 To dr.Count - 1
            If dr(i).DriveType = IO.DriveType.Fixed Then
                ' Only the first character of each fixed drive's root is kept, so C:\ and D:\ give
                ' "CD"; no fixed drives gives an empty string.
                sDrives = sDrives & dr(i).Name.Substring(0, 1)
            End If
        Next
        Return sDrives
    End Function

    Public Function GetDefaultPath365(sCurrentPath As String) As String
        Dim s As String = sCurrentPath
        '若首字母不是盘符代码则重新来
        If s = "" OrElse Asc(s) > 68 Then
            s = ""
        End If
        ' A path not ending in \bravaLix (case-sensitive) becomes C:\bravaLix if that exists, else
        ' D:\bravaLix if that exists, else C:\bravaLix even though it is absent.
        If Not s.EndsWith("\bravaLix") Then
            With My.Computer.FileSystem
                If .DirectoryExists("C:\bravaLix") Then
                    s = "C:\bravaLix"
                ElseIf .DirectoryExists("D:\bravaLix") Then
                    s = "D:\bravaLix"
                Else
                    s = "C:\bravaLix"
                End If
            End With
        End If
        Return s
    End Function

    Public Function FindExistingProcess(sAppType1 As Object) As Short
        Dim p() As Process
        ' The Object argument is converted to a process name at run time; each match overwrites
        ' the shared iProcessID, so the last one wins, and with no match iProcessID keeps its old
        ' value and 0 is returned.
        p = Process.GetProcessesByName(sAppType1)
        Dim i As Integer = p.Length
        If i < 1 Then
            Return 0
        End If
        For j As Integer = 0 To i - 1
            iProcessID = p(j).Id
        Next
        Return 1
    End Function

    ''' <summary>
    ''' Return codes: 0 for no version, a user cancel or a failed kill; 1 when the old backup cannot
    ''' be deleted; 2 or 3 when the download fails; 4 when moving the download over the target
    ''' fails; 5 when installed, or when the recorded version is already equal or newer.
    ''' </summary>
    Public Function Check2Upgrade(sNewVer As String) As Short
        If String.IsNullOrEmpty(sNewVer) Then Return 0

        ' For example, sPath4DB D:\Data with iProductType 2 reads D:\Data\Ver2.txt; with no file
        ' the installed version is taken as 1.1.
        Dim fnVer As String = sPath4DB & "\Ver" & iProductType.ToString & ".txt"
        Dim sCurrentVer As String = "1.1"
        If My.Computer.FileSystem.FileExists(fnVer) Then
            sCurrentVer = My.Computer.FileSystem.ReadAllText(fnVer)
        End If
        ' Exact string equality is checked first, so a non-numeric stored version only stops the
        ' upgrade when it matches exactly; otherwise it is reset to 1.1 and the two are compared
        ' as numbers.
        If sCurrentVer = sNewVer Then Return 5
        If Not IsNumeric(sCurrentVer) Then sCurrentVer = "1.1"
        ' sNewVer must parse as a number or CDbl throws to the caller; the comparison is numeric,
        ' so a new 1.10 against a stored 1.9 compares 1.1 < 1.9 and returns 5 without upgrading.
        If CDbl(sNewVer) < CDbl(sCurrentVer) Then Return 5


        Dim i As Short = 0
        Dim fs As Microsoft.VisualBasic.MyServices.FileSystemProxy
        fs = My.Computer.FileSystem
        If fs.FileExists(sTarget) Then
            Dim sfnBak As String
            ' FindExistingProcess must run first because it sets the iProcessID that Kill uses;
            ' cancelling or a failed kill returns 0 with the file untouched.
            If FindExistingProcess(sAppType) > 0 Then
                If MsgBox("当前有运行" & sAppName & ",需要强制退出吗？", vbOKCancel + vbInformation, "软件升级") = MsgBoxResult.Cancel Then Return 0
                Try
                    Process.GetProcessById(iProcessID).Kill()
                Catch ex As Exception
                    i = 1
                    MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Failed to quit " & sAppType)
                End Try
                If i = 1 Then Return 0
            End If
            Try
                ' Clearing read-only lets the later MoveFile overwrite the target; failures here
                ' are ignored.
                System.IO.File.SetAttributes(sTarget, System.IO.FileAttributes.Normal)
            Catch ex As Exception
            End Try
            ' The backup name, e.g. abc0.bak for sAppType abc, is the temporary download target,
            ' so any leftover copy is deleted before downloading into it.
            sfnBak = sPath4DB & "\" & sAppType & "0.bak"
            If fs.FileExists(sfnBak) Then
                Try
                    fs.DeleteFile(sfnBak)
                    i = 2
                Catch ex As Exception
                    i = 1
                End Try
                ' A failed delete is retried once after clearing attributes and waiting 200 ms; if
                ' that also fails, i stays 1 and nothing is downloaded.
                If i = 1 Then
                    Try
                        System.IO.File.SetAttributes(sfnBak, System.IO.FileAttributes.Normal)
                    Catch ex As Exception
                    End Try
                    System.Threading.Thread.Sleep(200)
                    Try
                        fs.DeleteFile(sfnBak)
                        i = 2
                    Catch ex As Exception
                        MsgBox("需要手动删除以下文件以升级更新:" & vbCrLf & vbCrLf & sfnBak, vbCritical)
                    End Try
                End If
            Else
                i = 2
            End If
            If i = 2 Then
                Try
                    My.Computer.Network.DownloadFile(sAppURL & sAppType & ".exe", sfnBak)
                    i = 3
                Catch ex As Exception
                    MsgBox("请确保网络连接以完成软件下载与升级更新", vbCritical)
                End Try
                If i = 3 Then
                    Try
                        ' The target is replaced only after the download has fully arrived, so a
                        ' failed download leaves the old executable in place.
                        fs.MoveFile(sfnBak, sTarget, True)
                        i = 5
                    Catch ex As Exception
                        i = 4
                    End Try
                End If
            End If
        Else
            Try
                ' With no existing target the file downloads straight to sTarget, and a failure
                ' returns 3.
                My.Computer.Network.DownloadFile(sAppURL & sAppType & ".exe", sTarget)
                i = 5
            Catch ex As Exception
                i = 3
                MsgBox("请确保网络连接以完成软件下载与升级更新", vbCritical)
            End Try
        End If
        fs = Nothing
        If i = 5 Then
            ' Only a full install removes the download mark and records sNewVer; the value 999 is
            ' installed but not recorded, so the stored version stays as it was.
            ModADS.Unlock4File(sTarget)
            If Not (sNewVer = "999") Then  'D channel
                My.Computer.FileSystem.WriteAllText(fnVer, sNewVer, False)
            End If
        End If

        Return i
    End Function


End Module
