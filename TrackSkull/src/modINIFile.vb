Module modINIFile
    Public Declare Auto Function GetPrivateProfileString Lib "kernel32" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileStringA Lib "kernel32.dll" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Drops the last folder of UserAppDataPath, which in Windows Forms is the version folder, and
    ''' keeps the trailing directory separator (a backslash on Windows) so file names can be appended directly.
    ''' </summary>
    Public strINIFilePath As String = Application.UserAppDataPath.Substring(0, Application.UserAppDataPath.LastIndexOf(IO.Path.DirectorySeparatorChar)) & IO.Path.DirectorySeparatorChar

    Public Function ReadKey(ByVal strINIFileName As String, ByVal strSection As String, ByVal strKey As String) As String
        Dim lngLen As Integer
        Dim lngStr As Long
        Dim strKeyReturned As String
        Dim strDefault As String
        strKeyReturned = Space(25500)
        ' A missing section or key comes back as "0", so callers cannot tell an absent key from a
        ' stored zero.
        strDefault = "0"

        lngLen = strKeyReturned.Length
        ' The return value counts characters copied, without the terminator, so Left trims the
        ' space padding of the 25500-character buffer.
        lngStr = GetPrivateProfileString(strSection, strKey, strDefault, strKeyReturned, lngLen, strINIFilePath & strINIFileName)
        ReadKey = Left(strKeyReturned, lngStr)

    End Function

    Public Sub WriteKey(ByVal strINIFileName As String, ByVal strSection As String, ByVal strKey As String, ByVal strValue As String)
        ' Writes through the ANSI entry point; the file name is taken relative to strINIFilePath,
        ' like ReadKey.
        WritePrivateProfileStringA(strSection, strKey, strValue, strINIFilePath & strINIFileName)
    End Sub
End Module
