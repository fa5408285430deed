' Stands in for JV-Link, the ActiveX client control of JRA-VAN Data Lab. (AxJVDTLabLib.AxJVLink and
' the interface JVDTLabLib.IJVLink that the form's Designer names). There is no COM and no data server
' here: the control serves JV-Data records from the files of a folder instead of downloading them.
'
' Setting: the environment variable JVLINK_DATA_DIR names the folder. Every file in it (not its
' subfolders) is one JV-Data file: one record a line, Shift-JIS, as the JV-Data specification gives
' the records. A file's stamp is its last write time as yyyyMMddHHmmss; JVOpen serves the files whose
' stamp is later than fromtime, oldest first. A missing or unset folder serves nothing.
'
' Only the members the program calls: JVInit, JVSetUIProperties, JVOpen, JVRead, JVClose, OcxState
' and ISupportInitialize, with JV-Link's return codes for them.
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

Namespace JVDTLabLib
    ' JV-Link's COM interface. The Designer only declares a field of this type.
    Public Interface IJVLink
    End Interface
End Namespace

Namespace AxJVDTLabLib
    Public Class AxJVLink
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Private Shared ReadOnly SJIS As Encoding = Encoding.GetEncoding(932)

        Private mInit As Boolean            ' JVInit 済み
        Private mFiles As List(Of String)   ' JVOpen で選んだファイル（null: JVOpen 前）
        Private mIndex As Integer           ' 読込中のファイル
        Private mReader As StreamReader     ' 読込中のファイルの行

        ' The ActiveX state the Designer restores from the form's resources; nothing here uses it.
        Public Property OcxState As AxHost.State

        ' JV-Link shows nothing on its form at run time.
        Public Sub New()
            Visible = False
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        ' The folder that holds the JV-Data files.
        Public Shared Function DataFolder() As String
            Return Environment.GetEnvironmentVariable("JVLINK_DATA_DIR")
        End Function

        Private Shared Function FileStamp(ByVal path As String) As String
            Return File.GetLastWriteTime(path).ToString("yyyyMMddHHmmss")
        End Function

        Public Function JVInit(ByVal sid As String) As Integer
            mInit = True
            Return 0
        End Function

        ' JV-Link shows its settings dialog here; the stand-in shows the one setting it has.
        Public Function JVSetUIProperties() As Integer
            MessageBox.Show("JV-Data フォルダ（環境変数 JVLINK_DATA_DIR）：" & vbCrLf & DataFolder(), "JV-Link の設定")
            Return 0
        End Function

        ' Returns 0 with the count of files to read, -1 when no file is newer than fromtime,
        ' -201 before JVInit. lastfiletimestamp is the newest served file's stamp.
        Public Function JVOpen(ByVal dataspec As String, ByVal fromtime As String, ByVal [option] As Integer,
                               ByRef readcount As Integer, ByRef downloadcount As Integer,
                               ByRef lastfiletimestamp As String) As Integer
            If Not mInit Then Return -201
            JVClose()

            Dim folder As String = DataFolder()
            Dim found As New List(Of String)
            If folder <> "" AndAlso Directory.Exists(folder) Then
                For Each f As String In Directory.GetFiles(folder)
                    If String.CompareOrdinal(FileStamp(f), fromtime) > 0 Then found.Add(f)
                Next
            End If
            found.Sort(Function(a, b)
                           Dim c As Integer = String.CompareOrdinal(FileStamp(a), FileStamp(b))
                           If c = 0 Then c = String.CompareOrdinal(a, b)
                           Return c
                       End Function)

            readcount = found.Count
            downloadcount = 0
            If found.Count = 0 Then Return -1
            lastfiletimestamp = FileStamp(found(found.Count - 1))
            mFiles = found
            mIndex = 0
            Return 0
        End Function

        ' Returns the byte length of the record put in buff, -1 at the end of each file, 0 after the
        ' last file, -201 before JVInit, -203 before JVOpen. filename is the file being read.
        Public Function JVRead(ByRef buff As String, ByRef size As Integer, ByRef filename As String) As Integer
            If Not mInit Then Return -201
            If mFiles Is Nothing Then Return -203
            Do
                If mIndex >= mFiles.Count Then Return 0
                filename = Path.GetFileName(mFiles(mIndex))
                If mReader Is Nothing Then mReader = New StreamReader(mFiles(mIndex), SJIS)
                Dim line As String = mReader.ReadLine()
                If line Is Nothing Then
                    mReader.Close()
                    mReader = Nothing
                    mIndex += 1
                    Return -1
                End If
                If line <> "" Then
                    buff = line & vbCrLf
                    size = SJIS.GetByteCount(buff)
                    Return size
                End If
            Loop
        End Function

        Public Function JVClose() As Integer
            If mReader IsNot Nothing Then mReader.Close()
            mReader = Nothing
            mFiles = Nothing
            Return 0
        End Function
    End Class
End Namespace
