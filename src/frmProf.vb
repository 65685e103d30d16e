''' <summary>
''' Edits one profile slot, chosen through EditProfNo. The caller must hand in the shared settings
''' objects through SetSettingsObject and SetProfileObject before the form loads, because Load reads
''' them at once. Save can first take another slot's settings file and replace its booklists with
''' the current ones. It writes that to the edited slot and reloads it into the shared object, then
''' stores the name and access flag. Reset does the same starting from defaults.
''' </summary>
Public Class frmProf
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    '変更対象のプロファイルNo
    Private _editProfNo As Integer
    Property EditProfNo() As Integer
        Get
            Return _editProfNo
        End Get
        Set(ByVal value As Integer)
            _editProfNo = value
        End Set
    End Property
    'iniファイルへの参照
    Private _aokset As aokoneko_settings
    'iniファイルへの参照
    Private _profset As profile_settings

    Sub SetSettingsObject(ByRef obj As aokoneko_settings)
        _aokset = obj
    End Sub
    Sub SetProfileObject(ByRef obj As profile_settings)
        _profset = obj
    End Sub

    '保存
    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click

        'ステップ 1：コピーする設定ファイルをプロファイルに書き込み
        If 0 < cboProfCopy.SelectedIndex Then
            ' Entries after index 0 begin with a two-digit slot number, so "03:本棚3" gives 3; index
            ' 0 is the do-nothing entry, which the test above skips.
            Dim profno As Integer = CInt(cboProfCopy.SelectedItem.ToString.Substring(0, 2))
            If (1 <= profno And profno <= 8) Then

                '一旦読込元のiniファイルを開き、booklist以外を上書き

                Dim tmpset As aokoneko_settings = New aokoneko_settings
                ' Every setting except the booklists comes from the chosen slot, while the
                ' booklists are kept from the edited profile.
                tmpset.Load(profno)
                'booklistをクリア
                tmpset.Booklists.Clear()
                'booklistをコピー
                tmpset.Booklists.AddRange(_aokset.Booklists)

                '書き込み
                tmpset.Save(_editProfNo)

                'コピーした設定を読み込み
                _aokset.Load(_editProfNo)
            End If

        End If

        'ステップ 2：現在のプロファイルに設定を書き込み（または反映)
        _profset.prof.profileName(_editProfNo) = txtProfName.Text
        ' The checkbox means "accessible" and the stored flag means "skip", so the value is
        ' inverted here and in Load.
        _profset.prof.bCursorSkipProfile(_editProfNo) = Not chkProfAccess.Checked

        'ステップ 3：プロファイルを書き込み
        _profset.Save()

        Me.Close()
    End Sub

    '初期状態に戻す
    Private Sub mnuReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuReset.Click

        'ステップ 1：デフォルト値で初期化し、プロファイルの設定を書き込み
        Dim tmpset As aokoneko_settings = New aokoneko_settings
        ' The booklists are still carried over, so a reset keeps them.
        tmpset.Init()
        'booklistをコピー
        tmpset.Booklists.AddRange(_aokset.Booklists)
        '書き込み
        tmpset.Save(_editProfNo)

        'ステップ 2：コピーした設定を反映
        _aokset.Load(_editProfNo)

        'ステップ 3：現在のプロファイルに設定を書き込み（または反映)
        _profset.prof.profileName(_editProfNo) = ""
        _profset.prof.bCursorSkipProfile(_editProfNo) = False

        'ステップ 4：プロファイルを書き込み
        _profset.Save()

        Me.Close()
    End Sub

    'キャンセル
    Private Sub mnuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        Me.Close()
    End Sub

    Private Sub frmProf_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtProfNo.Text = CStr(_editProfNo)
        txtProfName.Text = _profset.prof.profileName(_editProfNo)
        If txtProfName.Text = "" Then
            ' For slot 2 an empty name shows as "本棚2", and saving without editing stores that
            ' text.
            txtProfName.Text = String.Format("本棚{0}", _editProfNo)
        End If
        chkProfAccess.Checked = Not _profset.prof.bCursorSkipProfile(_editProfNo)

        'コピーコンボボックス
        cboProfCopy.Items.Clear()
        cboProfCopy.Items.Add("何もしない")
        For i As Integer = 1 To 8
            ' The edited slot is left out so it cannot be copied onto itself.
            If i <> _editProfNo Then
                If _profset.prof.profileName(i) = "" Then
                    cboProfCopy.Items.Add(String.Format("{0:00}", i) & ":本棚" & String.Format("{0}", i))
                Else
                    cboProfCopy.Items.Add(String.Format("{0:00}", i) & ":" & _profset.prof.profileName(i))
                End If
            End If
        Next
        cboProfCopy.SelectedIndex = 0
    End Sub

End Class
