Imports System.Reflection

''' <summary>
''' Edits, in the settings object it was handed, every setting that no other screen edits. Each
''' control is named after the settings field it edits. OK writes them back; Cancel changes
''' nothing.
''' </summary>
Public Class frmSetting

    ''' <summary>
    ''' SetSettingsObject assigns this. Load reads every field listed in strPages through its Screen
    ''' and Misc members, so it must be set before the form loads.
    ''' </summary>
    Private aokset As aokoneko_settings
    ''' <summary>
    ''' Set by frmSettingNoTab: all pages go on one scrolling page.
    ''' </summary>
    Protected bNoTab As Boolean = False

    ' ページ名、続いて設定項目名と表示名の組
    Private Shared ReadOnly strPages()() As String = { _
        New String() {"タップ・キー", _
            "nTapLeft", "左タップ", "nTapTop", "上タップ", "nTapRight", "右タップ", "nTapBottom", "下タップ", "nTapCenter", "中央タップ", _
            "nKeyLeft", "左キー", "nKeyUp", "上キー", "nKeyRight", "右キー", "nKeyDown", "下キー", _
            "nKeyS1", "F1キー", "nKeyAction", "決定キー", "nKeyS2", "F2キー", _
            "nScrollPrev", "ホイール上", "nScrollNext", "ホイール下", _
            "bNoKeyRepeat", "キーリピートしない", "bTapAndView", "選択中の本をタップで開く"}, _
        New String() {"本棚", _
            "bListShowFileSize", "ファイルサイズを表示", "bListShowAutoPos", "自動しおりの位置を表示", _
            "bListCompact", "短い表示", "bListFullpath", "フルパスで表示", "nListLogFontQuality", "本棚の文字品質", _
            "bFileDelete", "削除時にファイルも削除", "bMyOFDUse", "独自のファイル選択画面", "bMyOFD_icon16", "小さいアイコン"}, _
        New String() {"表示", _
            "strSideMark", "傍点の記号", "bShowDateTime", "時刻を表示", "bDrawNewPageLine", "改ページ線", _
            "bDrawStringTateRotateBitmap", "縦書き記号を画像で回転", "bAcceleration", "文字サイズをキャッシュ", _
            "bEmoneScreenFix", "画面の向きを補正", "nLogFontQuality", "本文の文字品質", "bPicViewScale", "画像を縮小表示", _
            "nTextColor", "文字色", "nInfoTextColor", "情報の文字色", "nBackColor", "背景色", _
            "nInvTextColor", "反転時の文字色", "nInvInfoTextColor", "反転時の情報の文字色", "nInvBackColor", "反転時の背景色"}, _
        New String() {"スクリプト", _
            "bAutoScriptLogRegist", "ログを本棚に登録", "bShowScriptDialogAtStart", "開始時に確認", "bShowScriptDialogAtEnd", "終了時に通知"}}

    Public Sub SetSettingsObject(ByRef obj As aokoneko_settings)
        ' Must be called before Load, because AddSettingControl reads each field's value through
        ' this object.
        aokset = obj
    End Sub

    ''' <summary>
    ''' The object that holds the field: the screen settings or the misc settings.
    ''' </summary>
    Private Function SettingField(ByVal strField As String, ByRef owner As Object) As FieldInfo
        ' The field name is looked up on screen_settings first and then on misc_settings. owner
        ' comes back as the matching member of aokset, ready for GetValue and SetValue.
        Dim fi As FieldInfo = GetType(aokoneko_settings.screen_settings).GetField(strField)
        owner = aokset.Screen
        If fi Is Nothing Then
            fi = GetType(aokoneko_settings.misc_settings).GetField(strField)
            owner = aokset.Misc
        End If
        Return fi
    End Function

    Private Sub frmSetting_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim pnlAll As Panel = Nothing
        Dim y As Integer = 4
        ' Without tabs, all pages go on one auto-scrolling panel, and y runs on across the pages.
        ' With tabs, each page gets its own TabPage and y starts again at 4.
        If bNoTab Then
            tabSetting.Visible = False
            pnlAll = New Panel
            pnlAll.Dock = DockStyle.Fill
            pnlAll.AutoScroll = True
            Me.Controls.Add(pnlAll)
        End If
        For Each strPage As String() In strPages
            Dim pnlPage As Control = pnlAll
            If bNoTab Then
                Dim lblPage As New Label
                ' In the single-page layout, this heading stands in for the tab.
                lblPage.Text = "■" & strPage(0)
                lblPage.Bounds = New Rectangle(2, y, 220, 18)
                pnlAll.Controls.Add(lblPage)
                y += 20
            Else
                Dim tp As New TabPage(strPage(0))
                tp.AutoScroll = True
                tabSetting.TabPages.Add(tp)
                pnlPage = tp
                y = 4
            End If
            ' The entries after the page name come in pairs, field name then label, hence Step 2
            ' and i + 1.
            For i As Integer = 1 To strPage.Length - 1 Step 2
                y = AddSettingControl(pnlPage, strPage(i), strPage(i + 1), y)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds the control for one field at y, loaded with its value, and returns the next y.
    ''' </summary>
    Private Function AddSettingControl(ByVal parent As Control, ByVal strField As String, ByVal strLabel As String, ByVal y As Integer) As Integer
        Dim owner As Object = Nothing
        Dim fi As FieldInfo = SettingField(strField, owner)
        ' The control is chosen in this order: Boolean, LogFontQuality, a name ending in Color,
        ' String, and then any other field as an index into the tap action list.
        Dim value As Object = fi.GetValue(owner)
        Dim ctl As Control

        ' A check box carries its own label, so no Label is added and the entry takes 22 pixels.
        If fi.FieldType Is GetType(Boolean) Then
            Dim chk As New CheckBox
            chk.Text = strLabel
            chk.Checked = CBool(value)
            chk.Bounds = New Rectangle(4, y, 210, 20)
            chk.Name = strField
            parent.Controls.Add(chk)
            Return y + 22
        End If

        Dim lbl As New Label
        lbl.Text = strLabel
        lbl.Bounds = New Rectangle(4, y, 210, 16)
        parent.Controls.Add(lbl)
        y += 16
        If fi.FieldType Is GetType(Microsoft.WindowsCE.Forms.LogFontQuality) Then
            Dim cbo As New ComboBox
            cbo.DropDownStyle = ComboBoxStyle.DropDownList
            ' The items are the enum's names, so setting SelectedItem from ToString picks the
            ' current value. OK parses it back with Enum.Parse.
            cbo.Items.AddRange([Enum].GetNames(fi.FieldType))
            cbo.SelectedItem = value.ToString
            ctl = cbo
        ElseIf strField.EndsWith("Color") Then
            ' ARGB の数値。ボタンで色を選ぶこともできる
            Dim txt As New TextBox
            ' The colour is held as the text of its ARGB integer. The button's Tag points at this
            ' box, so one click handler serves every colour field.
            txt.Text = value.ToString
            Dim btn As New Button
            btn.Text = "..."
            btn.Bounds = New Rectangle(180, y, 34, 22)
            btn.Tag = txt
            AddHandler btn.Click, AddressOf btnColor_Click
            parent.Controls.Add(btn)
            txt.Bounds = New Rectangle(4, y, 170, 22)
            txt.Name = strField
            parent.Controls.Add(txt)
            ' Returns early, since the box and button are placed here rather than by the shared
            ' placement below.
            Return y + 26
        ElseIf fi.FieldType Is GetType(String) Then
            Dim txt As New TextBox
            txt.Text = CStr(value)
            ctl = txt
        Else
            ' タップ・キーの動作：一覧の番号が動作コード
            Dim cbo As New ComboBox
            cbo.DropDownStyle = ComboBoxStyle.DropDownList
            cbo.Items.AddRange(aokset.TapItemLists().ToArray)
            ' A stored value is selected only when it lies within the list. Otherwise no item is
            ' selected.
            If CInt(value) < cbo.Items.Count Then cbo.SelectedIndex = CInt(value)
            ctl = cbo
        End If
        ' Shared placement: the label sits above and the control below, 26 pixels per control.
        ctl.Bounds = New Rectangle(4, y, 210, 22)
        ctl.Name = strField
        parent.Controls.Add(ctl)
        Return y + 26
    End Function

    Private Sub btnColor_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim txt As TextBox = CType(CType(sender, Button).Tag, TextBox)
        Dim n As Integer
        ' The dialog starts from the box's colour when the text parses. The choice is written back
        ' as its ARGB integer, so a fully opaque white becomes -1.
        If Integer.TryParse(txt.Text, n) Then dlgColor.Color = Color.FromArgb(n)
        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txt.Text = dlgColor.Color.ToArgb.ToString
        End If
    End Sub

    Private Sub mnuOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOk.Click
        ' 数値の欄をすべて確かめてから書き戻す
        For Each strPage As String() In strPages
            For i As Integer = 1 To strPage.Length - 1 Step 2
                Dim n As Integer
                ' Controls.Find searches all descendants, so it finds the box on whichever tab
                ' page or panel holds it. Every colour box is checked before anything is written,
                ' so a bad entry leaves all settings untouched.
                If strPage(i).EndsWith("Color") AndAlso Not Integer.TryParse(Me.Controls.Find(strPage(i), True)(0).Text, n) Then
                    MessageBox.Show(strPage(i + 1) & "には数値を入れてください。", "設定", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    Exit Sub
                End If
            Next
        Next
        For Each strPage As String() In strPages
            For i As Integer = 1 To strPage.Length - 1 Step 2
                Dim owner As Object = Nothing
                Dim fi As FieldInfo = SettingField(strPage(i), owner)
                Dim ctl As Control = Me.Controls.Find(strPage(i), True)(0)
                ' The branch follows how AddSettingControl built each control. The final Else is
                ' left with the colour boxes, which were checked as integers above, so CInt
                ' succeeds on them.
                If TypeOf ctl Is CheckBox Then
                    fi.SetValue(owner, CType(ctl, CheckBox).Checked)
                ElseIf fi.FieldType Is GetType(Microsoft.WindowsCE.Forms.LogFontQuality) Then
                    ' The selected item is an enum name, so Parse turns it back into the field's
                    ' own enum type.
                    fi.SetValue(owner, [Enum].Parse(fi.FieldType, CStr(CType(ctl, ComboBox).SelectedItem)))
                ElseIf TypeOf ctl Is ComboBox Then
                    ' A tap or key action is stored as its position in TapItemLists.
                    fi.SetValue(owner, CType(ctl, ComboBox).SelectedIndex)
                ElseIf fi.FieldType Is GetType(String) Then
                    fi.SetValue(owner, ctl.Text)
                Else
                    fi.SetValue(owner, CInt(ctl.Text))
                End If
            Next
        Next
        Me.Close()
    End Sub

    Private Sub mnuCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        ' Cancel only closes the form; nothing is written to the settings object.
        Me.Close()
    End Sub

End Class
