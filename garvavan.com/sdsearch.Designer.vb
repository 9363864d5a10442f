<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sdsearch
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.btnSet = New Button()
        Me.btnSearch = New Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.orgssp = New DataGridView()
        Me.vopr = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.vfld = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.vorgtxt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vrepltxt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnCancel = New Button()
        Me.qrySsp = New DataGridView()
        Me.vtype = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vfunid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vreftxt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.errMsg = New Label()
        CType(Me.orgssp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.qrySsp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnSet
        '
        Me.btnSet.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnSet.Location = New System.Drawing.Point(65, 9)
        Me.btnSet.Name = "btnSet"
        Me.btnSet.Size = New System.Drawing.Size(52, 24)
        Me.btnSet.TabIndex = 203
        Me.btnSet.Text = "設定"
        Me.btnSet.UseVisualStyleBackColor = False
        '
        'btnSearch
        '
        Me.btnSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnSearch.Location = New System.Drawing.Point(7, 9)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(52, 24)
        Me.btnSearch.TabIndex = 202
        Me.btnSearch.Text = "檢索"
        Me.btnSearch.UseVisualStyleBackColor = False
        '
        'orgssp
        '
        Me.orgssp.AllowUserToAddRows = False
        Me.orgssp.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.orgssp.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.orgssp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.orgssp.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
        Me.orgssp.ColumnHeadersHeight = 20
        Me.orgssp.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.vopr, Me.vfld, Me.vorgtxt, Me.vrepltxt})
        Me.orgssp.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.orgssp.Location = New System.Drawing.Point(7, 39)
        Me.orgssp.Name = "orgssp"
        Me.orgssp.RowHeadersWidth = 20
        Me.orgssp.RowTemplate.Height = 24
        Me.orgssp.ShowCellErrors = False
        Me.orgssp.ShowRowErrors = False
        Me.orgssp.Size = New System.Drawing.Size(588, 146)
        Me.orgssp.TabIndex = 204
        '
        'vopr
        '
        Me.vopr.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.vopr.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.vopr.Frozen = True
        Me.vopr.HeaderText = "組合"
        Me.vopr.Items.AddRange(New Object() {"1-或", "2-且", "3-非"})
        Me.vopr.Name = "vopr"
        Me.vopr.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.vopr.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.vopr.Width = 80
        '
        'vfld
        '
        Me.vfld.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.vfld.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.vfld.HeaderText = "欄位"
        Me.vfld.Items.AddRange(New Object() {"1-欄位", "2-定字", "3-線條", "4-區間", "5-維護表列", "6-維護表格", "7-列印模式", "8-維護清除模式", "9-維護檢核模式", "10-上列全部"})
        Me.vfld.Name = "vfld"
        Me.vfld.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.vfld.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.vfld.Width = 120
        '
        'vorgtxt
        '
        Me.vorgtxt.HeaderText = "檢核內容"
        Me.vorgtxt.Name = "vorgtxt"
        Me.vorgtxt.Width = 200
        '
        'vrepltxt
        '
        Me.vrepltxt.HeaderText = "取代內容"
        Me.vrepltxt.Name = "vrepltxt"
        Me.vrepltxt.Width = 200
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnCancel.Location = New System.Drawing.Point(123, 9)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(63, 24)
        Me.btnCancel.TabIndex = 201
        Me.btnCancel.Text = "取消"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'qrySsp
        '
        Me.qrySsp.AllowUserToAddRows = False
        Me.qrySsp.AllowUserToDeleteRows = False
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.qrySsp.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
        Me.qrySsp.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.qrySsp.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
        Me.qrySsp.ColumnHeadersHeight = 20
        Me.qrySsp.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.vtype, Me.vfunid, Me.vreftxt})
        Me.qrySsp.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.qrySsp.Location = New System.Drawing.Point(7, 191)
        Me.qrySsp.Name = "qrySsp"
        Me.qrySsp.RowHeadersWidth = 48
        Me.qrySsp.RowTemplate.Height = 24
        Me.qrySsp.ShowCellErrors = False
        Me.qrySsp.ShowRowErrors = False
        Me.qrySsp.Size = New System.Drawing.Size(588, 212)
        Me.qrySsp.TabIndex = 205
        '
        'vtype
        '
        Me.vtype.HeaderText = "刊物別"
        Me.vtype.Name = "vtype"
        Me.vtype.ReadOnly = True
        Me.vtype.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.vtype.Width = 80
        '
        'vfunid
        '
        Me.vfunid.HeaderText = "代號"
        Me.vfunid.Name = "vfunid"
        Me.vfunid.ReadOnly = True
        Me.vfunid.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.vfunid.Width = 120
        '
        'vreftxt
        '
        Me.vreftxt.HeaderText = "關聯資訊"
        Me.vreftxt.Name = "vreftxt"
        Me.vreftxt.ReadOnly = True
        Me.vreftxt.Width = 400
        '
        'errMsg
        '
        Me.errMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.errMsg.ForeColor = System.Drawing.Color.Red
        Me.errMsg.Location = New System.Drawing.Point(239, 9)
        Me.errMsg.Name = "errMsg"
        Me.errMsg.Size = New System.Drawing.Size(346, 20)
        Me.errMsg.TabIndex = 206
        '
        'sdsearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Cornsilk
        Me.ClientSize = New System.Drawing.Size(597, 405)
        Me.Controls.Add(Me.btnSet)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.orgssp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.qrySsp)
        Me.Controls.Add(Me.errMsg)
        Me.Name = "sdsearch"
        Me.ShowInTaskbar = False
        Me.Text = "彈性格式搜尋處理[SDSearch]"
        CType(Me.orgssp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.qrySsp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnSet As Button
    Friend WithEvents btnSearch As Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents orgssp As DataGridView
    Friend WithEvents vopr As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents vfld As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents vorgtxt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vrepltxt As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents btnCancel As Button
    Friend WithEvents qrySsp As DataGridView
    Friend WithEvents errMsg As Label
    Friend WithEvents vtype As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vfunid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vreftxt As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
