' Provides shared helpers: opening ADO connections to Jet databases, reading INI values through
' the Win32 GetPrivateProfileString call, and resolving application folders. It also translates
' between racecourse names, codes and regions, going grades, weekdays and formatted race times.
' ADO_dbOpen and ConnectDB open the connection objects declared in Module2, and F_convertZyoJRA
' rewrites Module2's convZyo table on every call. The converters are plain Select tables;
' unmatched input yields an empty string or 0, except in F_convertJraCodeToName, which then
' returns Nothing.
Imports System.Text
Imports Microsoft.VisualBasic.DateAndTime
Module Module5
    ''' <summary>
    ''' Binds the ANSI entry point. Windows copies at most nSize characters into the StringBuilder
    ''' and returns the number of characters copied.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "KERNEL32.DLL" Alias "GetPrivateProfileStringA" _
      (ByVal lpAppName As String, _
       ByVal lpKeyName As String, _
       ByVal lpDefault As String, _
       ByVal lpReturnedString As StringBuilder, _
       ByVal nSize As Integer, _
       ByVal lpFileName As String) As Integer

    Public Function F_nagoyaName(ByVal tarZyo As String) As String

        ' Only the two-character form is expanded to the full name; every other value passes
        ' through unchanged.
        If tarZyo = "名古" Then
            F_nagoyaName = "名古屋"
        Else
            F_nagoyaName = tarZyo
        End If

    End Function


    '*************************************************************************************************
    '* 機能    : ＡＤＯ　データベース　ＯＰＥＮ
    '* 関数名  : Function ADO_dbOpen(lngNo : Long, filedbName : String, strPass : String) As Boolean
    '* 引数    : 
    '* 返り値  : 
    '* 機能説明: ①
    '*************************************************************************************************
    Public Function ADO_dbOpen(ByVal lngNo As Long, ByVal filedbName As String, ByVal strPass As String) As Boolean

        ' The handler is installed first and then cleared if any of the three mode flags is True.
        ' In those modes an open failure is raised to the caller instead of producing the message
        ' box and a False result.
        On Error GoTo err_

        If booKanri = True Then On Error GoTo 0
        If booKigen = True Then On Error GoTo 0
        If booZyunkai = True Then On Error GoTo 0

        ' A slot number other than 1, 2 or 3 matches no Case, so nothing is opened and the
        ' function returns its default value of False without any message.
        Select Case lngNo
            Case 1
                With dbCon01
                    .ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" _
                                      & filedbName & ";Persist Security Info=False;Jet OLEDB:Database Password=" _
                                      & strPass & ";"
                    ' This 10-second limit applies to commands run on the connection, not to the
                    ' Open call itself.
                    .CommandTimeout = 10

                    .Open()
                End With
                ADO_dbOpen = True
            Case 2
                With dbCon02
                    .ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" _
                                      & filedbName & ";Persist Security Info=False;Jet OLEDB:Database Password=" _
                                      & strPass & ";"
                    .CommandTimeout = 10

                    .Open()
                End With
                ADO_dbOpen = True



            Case 3
                With dbCon03
                    .ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" _
                                      & filedbName & ";Persist Security Info=False;Jet OLEDB:Database Password=" _
                                      & strPass & ";"
                    .CommandTimeout = 10

                    .Open()
                End With
                ADO_dbOpen = True
        End Select

        On Error GoTo 0
        Exit Function
' Reached for any error raised while the handler is active; the caller gets False after the
' message, and the connection remains unopened.
err_:
        ADO_dbOpen = False
        MsgBox("dataファイルが開けません")

    End Function


    '*************************************************************************************************
    '* 機能    : iniファイル
    '* 関数名  : Function GetProfileDataStr(ByVal strAppName As String, _
    '*         :                            ByVal strKeyName As String, _
    '*         :                            ByVal strFileName As String) As String
    '* 引数    : 
    '* 返り値  : 
    '* 機能説明: ②
    '*************************************************************************************************
    Public Function GetProfileDataStr(ByVal strAppName As String, _
                                  ByVal strKeyName As String, _
                                  ByVal strFileName As String _
                                  ) As String

        ' The 1024-character capacity caps the length of a value that can be read. A missing
        ' section or key yields the empty default.
        Dim strBuf As StringBuilder = New StringBuilder(1024)
        Dim lRet As String
        Dim strDefault As String

        'デフォルト値
        strDefault = ""
        'INI ファイルを読む
        lRet = GetPrivateProfileString(strAppName, strKeyName, strDefault, strBuf, strBuf.Capacity, strFileName)

        GetProfileDataStr = strBuf.ToString

    End Function


    '*************************************************************************************************
    '* 機能    : データベースへコネクトする
    '* 関数名  : ConnectDB() As Boolean
    '* 引数    : 
    '* 返り値  : 
    '* 機能説明: ③
    '*************************************************************************************************
    Public Function ConnectDB() As Boolean

        On Error GoTo err_
        Dim booRetCode As Boolean = False

        ' Every call creates a fresh connection and replaces the reference held in gCon before
        ' opening it with Module2's strConnectString.
        gCon = New ADODB.Connection

        gCon.Open(strConnectString)

        booRetCode = True
exit_:
        ConnectDB = booRetCode
        Exit Function
err_:
        booRetCode = False
        MsgBox(Err.Description)
        ' Resume clears the pending error and jumps back so the function returns booRetCode, which
        ' is False on this path.
        Resume exit_
    End Function

    '***
    Public Function F_myPath() As String
        ' Returns the folder that holds the running assembly, not the current working directory.
        F_myPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
    End Function

    Public Function F_appPath() As String
        ' Per-user roaming application data plus tipsterGOLD. Module2 builds its database path and
        ' this module builds the Jra.ini path from this value.
        F_appPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\tipsterGOLD"
    End Function

    ''' <summary>
    ''' 管理者用ドライブ（管理用の C:\VB\... や 実行ファイルのドライブ:\VB\... の "C:"）。Jra.ini の
    ''' KanriDrive がフォルダを指せばそのフォルダ、無ければ実行ファイルのドライブ。末尾に \ は付かない。
    ''' </summary>
    Public Function F_kanriDrive() As String
        ' The fallback is the first character of the executable's path plus a colon. For example,
        ' an executable under D:\ gives "D:".
        F_kanriDrive = New cIni(F_appPath() & "\Jra.ini").GetIniString("SpAnalyzer", "KanriDrive", Mid(F_myPath(), 1, 1) & ":")
    End Function

    ''' <summary>
    ''' This is the inverse of F_convertZyoJRA for the ten two-digit codes. Because there is no Case
    ''' Else, any other code returns Nothing.
    ''' </summary>
    Public Function F_convertJraCodeToName(ByVal zyoCode As String) As String
        Select Case zyoCode
            Case "01"
                F_convertJraCodeToName = "札幌"
            Case "02"
                F_convertJraCodeToName = "函館"
            Case "03"
                F_convertJraCodeToName = "福島"
            Case "04"
                F_convertJraCodeToName = "新潟"
            Case "05"
                F_convertJraCodeToName = "東京"
            Case "06"
                F_convertJraCodeToName = "中山"
            Case "07"
                F_convertJraCodeToName = "中京"
            Case "08"
                F_convertJraCodeToName = "京都"
            Case "09"
                F_convertJraCodeToName = "阪神"
            Case "10"
                F_convertJraCodeToName = "小倉"
        End Select
    End Function


    Public Function F_convertZyoJRA(ByVal zyoName As String) As String

        ' Names that do not start with the full-width Ｊ are returned unchanged. Otherwise the two
        ' characters after it are looked up: "Ｊ東京" becomes "東京", matches index 5 and returns "05".
        ' A name not in the table returns "".
        If Left(zyoName, 1) <> "Ｊ" Then F_convertZyoJRA = zyoName : Exit Function

        zyoName = Mid(zyoName, 2, 2)

        ' The table is refilled on every call, so anything else stored in convZyo is overwritten
        ' here.
        convZyo(1) = "札幌"
        convZyo(2) = "函館"
        convZyo(3) = "福島"
        convZyo(4) = "新潟"
        convZyo(5) = "東京"
        convZyo(6) = "中山"
        convZyo(7) = "中京"
        convZyo(8) = "京都"
        convZyo(9) = "阪神"
        convZyo(10) = "小倉"
        Dim i As Long
        For i = 1 To 10
            If convZyo(i) = zyoName Then
                F_convertZyoJRA = Format(i, "00")
                Exit Function
            End If
        Next i
        F_convertZyoJRA = ""
    End Function

    ''' <summary>
    ''' Converts a time in seconds to display text. For example, 95.3 gives Min 1, sec01 35 and
    ''' sec02 3, producing "1:35:3". A time of 35.3 gives "35:3", and zero or a negative value gives
    ''' "".
    ''' </summary>
    Public Function F_time(ByVal motoTime As Single) As String

        If motoTime > 0 Then
            Dim Min As Long, sec01 As Long, sec02 As Long
            If motoTime >= 60 Then
                Min = Int(motoTime / 60)
                sec01 = Int(motoTime - Min * 60)
                ' The tenths come from the fractional remainder times ten. Assigning that value to
                ' a Long rounds it to the nearest whole number, so a Single error such as 2.9999
                ' still becomes 3.
                sec02 = CSng((motoTime - Min * 60 - sec01) * 10)
            Else
                sec01 = Int(motoTime)
                sec02 = CSng((motoTime - sec01) * 10)
            End If

            If Min = 0 Then
                F_time = Format(sec01, "00") & ":" & Format(sec02, "0")
            Else '2004-09-14 ダービー前半から追加
                ' The "##" format drops any leading zero on the minutes, while the seconds always
                ' keep two digits.
                F_time = Format(Min, "##") & ":" & Format(sec01, "00") & ":" & Format(sec02, "0")
            End If
        Else
            F_time = ""

        End If
    End Function

    ''' <summary>
    ''' Rebuilds the string one character at a time, skipping both half-width and full-width spaces;
    ''' empty input returns "".
    ''' </summary>
    Public Function F_KillBlank(ByVal strTar As String) As String
        Dim lngTarLen As Long
        Dim lngLoop As Long
        F_KillBlank = ""
        lngTarLen = Len(strTar)
        If lngTarLen > 0 Then
            For lngLoop = 1 To lngTarLen
                If Mid(strTar, lngLoop, 1) = " " Or Mid(strTar, lngLoop, 1) = "　" Then

                Else
                    F_KillBlank = F_KillBlank & Mid(strTar, lngLoop, 1)
                End If
            Next lngLoop
        Else
            F_KillBlank = ""
        End If


    End Function

    Public Function F_chengeYoubi(ByVal tarDay As Date) As String

        ' Passing Monday as the first day makes Weekday return 1 for Monday through 7 for Sunday.
        Select Case Weekday(tarDay, FirstDayOfWeek.Monday)
            Case 1
                F_chengeYoubi = "(月)"
            Case 2
                F_chengeYoubi = "(火)"
            Case 3
                F_chengeYoubi = "(水)"
            Case 4
                F_chengeYoubi = "(木)"
            Case 5
                F_chengeYoubi = "(金)"
            Case 6
                F_chengeYoubi = "(土)"
            Case 7
                F_chengeYoubi = "(日)"
            Case Else
                F_chengeYoubi = ""
        End Select
    End Function

    ''' <summary>
    ''' Maps local course names to code strings. Some codes, such as "7" and "8", are returned
    ''' without a leading zero, unlike the zero-padded "01" to "10" that the JRA converters use.
    ''' </summary>
    Public Function F_Convert_zyocode(ByVal strTar As String) As String
        Select Case strTar
            Case "金沢"
                F_Convert_zyocode = "22"
            Case "名古"
                F_Convert_zyocode = "24"
            Case "笠松"
                F_Convert_zyocode = "23"
            Case "大井"
                F_Convert_zyocode = "20"
            Case "川崎"
                F_Convert_zyocode = "21"
            Case "船橋"
                F_Convert_zyocode = "19"
            Case "浦和"
                F_Convert_zyocode = "18"
            Case "園田"
                F_Convert_zyocode = "27"
            Case "姫路"
                F_Convert_zyocode = "28"
            Case "高知"
                F_Convert_zyocode = "31"
            Case "盛岡"
                F_Convert_zyocode = "10"
            Case "水沢"
                F_Convert_zyocode = "11"
            Case "旭川"
                F_Convert_zyocode = "7"
            Case "札幌"
                F_Convert_zyocode = "8"
            Case "門別"
                F_Convert_zyocode = "36"
            Case "佐賀"
                F_Convert_zyocode = "32"
            Case "荒尾"
                F_Convert_zyocode = "33"
            Case "福山"
                F_Convert_zyocode = "30"
            Case Else
                F_Convert_zyocode = ""
        End Select
    End Function

    ''' <summary>
    ''' Groups the same local course names as F_Convert_zyocode into regions; any other name returns
    ''' "".
    ''' </summary>
    Public Function F_Convert_chiiki(ByVal strTar As String) As String
        Select Case strTar
            Case "金沢"
                F_Convert_chiiki = "金沢"
            Case "名古", "笠松"
                F_Convert_chiiki = "東海"
            Case "大井", "川崎", "船橋", "浦和"
                F_Convert_chiiki = "南関"
            Case "園田", "姫路"
                F_Convert_chiiki = "兵庫"
            Case "高知"
                F_Convert_chiiki = "高知"
            Case "旭川", "札幌", "門別"
                F_Convert_chiiki = "北海"
            Case "佐賀", "荒尾"
                F_Convert_chiiki = "九州"
            Case "盛岡", "水沢"
                F_Convert_chiiki = "岩手"
            Case "福山"
                F_Convert_chiiki = "福山"
            Case Else
                F_Convert_chiiki = ""
        End Select
    End Function

    ''' <summary>
    ''' Maps the going letters to 1 through 4 and anything else to 0. F_Convert_baba02 reverses the
    ''' mapping, so 0 or any other number comes back as "".
    ''' </summary>
    Public Function F_Convert_baba(ByVal strTar As String) As Integer
        Select Case strTar
            Case "良"
                F_Convert_baba = 1
            Case "稍"
                F_Convert_baba = 2
            Case "重"
                F_Convert_baba = 3
            Case "不"
                F_Convert_baba = 4
            Case Else
                F_Convert_baba = 0
        End Select
    End Function
    Public Function F_Convert_baba02(ByVal lngTar As Integer) As String
        Select Case lngTar
            Case 1
                F_Convert_baba02 = "良"
            Case 2
                F_Convert_baba02 = "稍"
            Case 3
                F_Convert_baba02 = "重"
            Case 4
                F_Convert_baba02 = "不"
            Case Else
                F_Convert_baba02 = ""
        End Select
    End Function
End Module
