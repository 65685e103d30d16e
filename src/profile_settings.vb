' Persists profile settings as XML in an aozorakoneko folder under the user's Personal folder: a
' settings version, the active profile number, and profile names with skip flags. Init sets that
' folder path, so it must run before Load or Save. Load falls back to Init when the file is
' missing or cannot be deserialized. Every path then stamps the current version through
' InitNewVersion.
Imports System.IO
Imports System.Xml.Serialization

Public Class profile_settings
    Public Class profile_params
        Public ver As Integer                       '設定ファイルのバージョン・バージョンアップの差分を取るために必要
        Public nActiveProfile As Integer            '現在選択されているプロファイル
        Public bCursorSkipProfile(8) As Boolean     'プロファイル名表示領域でカーソルキーを押したときにスキップするかどうか
        Public profileName(8) As String             'プロファイル名
    End Class

    Private strSettingFilePath As String            ' 設定ファイルの入っているフォルダのパス

    Public prof As New profile_params

    Public Sub Init()
        '初期化
        strSettingFilePath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\aozorakoneko\"

        prof.nActiveProfile = 1
        ' Each array has indices 0 to 8, and only 1 to 8 are cleared here.
        For ipro As Integer = 1 To 8
            prof.profileName(ipro) = ""
        Next
        Call InitNewVersion()
    End Sub

    Public Sub InitNewVersion()
        If prof.ver < 126 Then
        End If

        '読み込んだ設定を最新バージョンに移行させる
        prof.ver = appver_major * 100 + appver_minor

    End Sub

    Public Sub Load()
        Dim strFileName = "aokonekoprof.xml"
        If File.Exists(strSettingFilePath & strFileName) = False Then Init() : Exit Sub

        'Serializer
        Dim fs As FileStream
        Dim xml As XmlSerializer
        xml = New XmlSerializer(GetType(profile_params))

        fs = New FileStream(strSettingFilePath & strFileName, FileMode.Open)
        Try
            prof = CType(xml.Deserialize(fs), profile_params)
        Catch ex As Exception
            ' The stream is closed here because Exit Sub skips the Close after the Try block.
            fs.Close()
            MessageBox.Show("設定ファイルが壊れています。初期化して起動します。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Init()
            Exit Sub
        End Try
        fs.Close()

        Call InitNewVersion()
    End Sub

    Public Sub Save()
        Dim strFileName = "aokonekoprof.xml"
        If Directory.Exists(strSettingFilePath) = False Then _
            Directory.CreateDirectory(strSettingFilePath)

        Dim fs As FileStream
        Dim xml As XmlSerializer
        xml = New XmlSerializer(GetType(profile_params))

        ' FileMode.Create truncates an existing file, so each Save replaces the whole settings
        ' file.
        fs = New FileStream(strSettingFilePath & strFileName, FileMode.Create)
        xml.Serialize(fs, prof)
        fs.Close()
    End Sub
End Class
