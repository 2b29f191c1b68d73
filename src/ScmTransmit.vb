' Uploads a local file to the FTP server named in gFtp, and turns DataTable rows into CSV lines.
' ftpTransmit_Put builds the request and starts BeginGetRequestStream; the callback
' ftpTransmit_StartTransfer runs later, reads the whole file and writes it to the server stream.
' Both use the ftpTransmit field, so start only one upload per instance at a time. Option Compare
' Text makes the string comparisons here case-insensitive.
Option Compare Text

Imports System.Data.OleDb
Imports System.Net
Imports System.IO
Imports System.Threading
Imports Microsoft.VisualBasic

Public Class ScmTransmit

#Region "定数"
#End Region

#Region "変数"
    ''' <summary>
    ''' This holds the request from the latest ftpTransmit_Put. The callback ends the asynchronous
    ''' call on this field, not on its own argument.
    ''' </summary>
    Dim ftpTransmit As FtpWebRequest = Nothing
#End Region

#Region "FtpTransmit"
    Public Sub ftpTransmit_Put(ByVal serverFileName As String, ByVal localFileName As String)
        Dim result As IAsyncResult
        Dim uri As New UriBuilder

        uri.Scheme = System.Uri.UriSchemeFtp
        uri.Host = gFtp.Address
        uri.Port = 21
        uri.Path = serverFileName
        uri.UserName = gFtp.User
        uri.Password = gFtp.Password
        ftpTransmit = DirectCast(WebRequest.Create(uri.Uri), FtpWebRequest)
        ' Passive mode and binary transfer are used, with the fixed port 21, so file bytes are
        ' sent unchanged.
        ftpTransmit.UsePassive = True
        ftpTransmit.UseBinary = True

        result = Nothing

        Try
            Dim transferState As New TransferStateInfo
            transferState.fileName = localFileName
            transferState.client = Me
            '送信完了するまでの時間 4MBで4分なら　30000くらい必要みたい。ジッマー10000は短い
            ftpTransmit.ReadWriteTimeout = 30000
            'サーバーアップロードメソッド
            ftpTransmit.Method = WebRequestMethods.Ftp.UploadFile
            'サーバーアップロード
            result = ftpTransmit.BeginGetRequestStream(New AsyncCallback(AddressOf ftpTransmit_StartTransfer), transferState)
        Catch ex As Exception
            ' If a WebException comes after the asynchronous call has started, the code waits for
            ' it to complete and ends it, which closes the stream. The exception is then rethrown
            ' to the caller either way.
            If TypeOf ex Is WebException AndAlso result IsNot Nothing Then
                While Not result.IsCompleted
                    Thread.SpinWait(20)
                End While
                Using requestStream As Stream = ftpTransmit.EndGetRequestStream(result)
                End Using
            End If
            ' The upload did not start: the caller is told.
            Throw
        End Try
    End Sub

    Private Class TransferStateInfo
        Public fileName As String
        Public client As ScmTransmit
    End Class

    Public Sub ftpTransmit_StartTransfer(ByVal ar As IAsyncResult)
        Dim requestStream As Stream = Nothing
        Dim transferState As TransferStateInfo = _
            DirectCast(ar.AsyncState, TransferStateInfo)

        Try
            ' Finish connecting to the server.
            requestStream = Me.ftpTransmit.EndGetRequestStream(ar)
            Dim localFile As FileStream = Nothing

            Try
                localFile = File.OpenRead(transferState.fileName)
                Dim fileLength As Long = localFile.Length
                ' A VB array bound makes fileLength+1 bytes, but only fileLength bytes are read
                ' and written. For example, a 4-byte file uses a 5-byte array and sends 4 bytes.
                Dim fileData(fileLength) As Byte
                localFile.Read(fileData, 0, fileLength)

                ' Write the data to the stream connected to the server.
                requestStream.Write(fileData, 0, fileLength)
            Catch ex As Exception
                ' A local file that cannot be read fails the upload too (logged below).
                Throw
            Finally
                If localFile IsNot Nothing Then
                    localFile.Close()
                End If
            End Try
        Catch ex As Exception
            ' Errors are logged with the file name and are not rethrown, so a return from
            ' ftpTransmit_Put does not show that the upload succeeded.
            logput("FTP送信に失敗しました。" & transferState.fileName & " " & ex.Message)
        Finally
            If requestStream IsNot Nothing Then
                requestStream.Close()
            End If
        End Try
    End Sub

#End Region

#Region "共通関数"
    Public Function BackupToFile_ADO_NET(ByRef pDt As DataTable, ByRef aFileNum As Integer) As Integer

        Dim i As Integer
        Dim y As Integer
        Dim ColTmp As DataColumn

        Dim TotalCount As Integer = 0

        'CSV各行
        Dim Columns As String

        ' The three arrays are cleared and then grown by one per row, so afterwards they hold one
        ' entry per row, in row order.
        ReDim IDNumberList(-1)
        ReDim str名簿区分(-1)
        ReDim int選挙ID(-1)

        For y = 0 To pDt.Rows().Count() - 1

            'Redim先行で配列を
            ReDim Preserve IDNumberList(TotalCount)
            IDNumberList(TotalCount) = pDt.Rows(y)("個人番号")
            ReDim Preserve str名簿区分(TotalCount)
            str名簿区分(TotalCount) = pDt.Rows(y)("名簿区分")
            ReDim Preserve int選挙ID(TotalCount)
            int選挙ID(TotalCount) = pDt.Rows(y)("選挙ID")

            Columns = ""

            For i = 0 To pDt.Columns().Count() - 1

                ColTmp = pDt.Columns(i)

                With ColTmp

                    If .ColumnName <> "送信日時" Then
                        Columns = Columns & IIf(IsDBNull(pDt.Rows(y)(i)), "", pDt.Rows(y)(i)) & ","
                    Else
                        Columns = Columns & dtTxDateTime.ToString & ","
                    End If

                End With
            Next i

            ' Line breaks are removed so each record stays on one CSV line. For example, "A",
            ' DBNull and "x" with a line feed before "y" become "A,,xy,", and then "A,,xy"
            ' followed by CrLf.
            Columns = Columns.Replace(vbCr, "").Replace(vbLf, "")

            If Right(Columns, 1) = "," Then
                ' Len(vbTab) is 1, so this removes exactly the trailing comma before the line end
                ' is added.
                Columns = Left(Columns, Len(Columns) - Len(vbTab)) & vbCrLf
            End If

            ' Print adds no newline of its own, so the CrLf added above ends each record. The
            ' caller's file number is closed after the loop.
            Print(aFileNum, Columns)

            'Totalレコード数
            TotalCount = TotalCount + 1

        Next y

        'ファイルクローズ
        FileClose(aFileNum)

        '処理件数はTotalCountになる
        BackupToFile_ADO_NET = TotalCount

    End Function

    Public Function DBSConv(ByRef src As Object) As String

        '先頭と末尾の空白は削除
        If IsDBNull(src) Then
            DBSConv = ""
        Else
            ' DBNull becomes an empty string. Otherwise the value is trimmed and each single quote
            ' is doubled for an SQL literal, so " it's " becomes "it''s".
            DBSConv = Replace(Trim(src), "'", "''")
        End If

    End Function
#End Region

End Class
