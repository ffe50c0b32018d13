''' <summary>
''' Removes the download mark from a file. Unlock4File clears the file's attributes, then uses the
''' kernel32 GetFileAttributes and DeleteFile calls to find and delete its Zone.Identifier alternate
''' data stream.
''' </summary>
Module ModADS

    Private Declare Unicode Function GetFileAttributes Lib "kernel32" Alias "GetFileAttributes" (ByVal fileName As String) As Int32

    Private Declare Unicode Function DeleteFile Lib "kernel32" Alias "DeleteFile" (ByVal fileName As String) As Boolean
    ''' <summary>
    ''' 删除下载文件或复制文件后的屏障。2019-12-19
    ''' </summary>
    ''' <param name="sDestiFile">目标文件全路径，受保护完整文件名称</param>
    ''' <returns>2：解锁成功</returns>
    Public Function Unlock4File(ByVal sDestiFile As String) As Integer
        Dim ok As Boolean
        Dim strFileStream As String
        Dim i As Short
        Try
            System.IO.File.SetAttributes(sDestiFile, System.IO.FileAttributes.Normal)
            Threading.Thread.Sleep(300)
        Catch ex As System.Exception
        End Try
        strFileStream = sDestiFile & ":Zone.Identifier"
        i = 0
        ' GetFileAttributes returns -1 when the stream is absent, so the name with :$DATA appended
        ' is tried as a second form before giving up.
        If GetFileAttributes(strFileStream) = -1 Then
            strFileStream = strFileStream & ":$DATA"
            ok = GetFileAttributes(strFileStream) >= 0
            If ok Then i = 1
        Else
            i = 1
        End If
        ' Result 2 means no stream was found or it was deleted; 1 means DeleteFile failed.
        If i = 0 Then
            Unlock4File = 2
        Else
            ok = DeleteFile(strFileStream)
            If ok Then
                Unlock4File = 2
            Else
                Unlock4File = 1
            End If
        End If
    End Function

End Module
