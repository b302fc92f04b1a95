''' <summary>
''' The transfer settings that InitStup reads from adsetup, and the FTP upload that sends a saved
''' voucher's attachment to the documents server.
''' </summary>
Module FTPModule

    Public MFTP_HostName_Docs As String = "", MFTP_UserName_Docs As String = "", MFTP_Password_Docs As String = "", MWeb_URL_Docs As String = ""
    Public MFTP_HostName_items As String = "", MFTP_UserName_items As String = "", MFTP_Password_items As String = "", MWeb_URL_Items As String = ""

    ''' <summary>
    ''' Uploads mLocalFile to the ftp:// address mRemoteAddress. Returns "" on success, else the
    ''' error text.
    ''' </summary>
    Public Function UploadFile(ByVal mLocalFile As String, ByVal mRemoteAddress As String, ByVal mUserName As String, ByVal mPassword As String) As String
        Try
            My.Computer.Network.UploadFile(mLocalFile, mRemoteAddress, mUserName, mPassword)
        Catch ex As Exception
            Return ex.Message
        End Try
        Return ""
    End Function

End Module
