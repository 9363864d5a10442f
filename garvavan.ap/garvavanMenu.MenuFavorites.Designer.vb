Partial Class garvavanMenu
    Inherits System.Windows.Forms.Form

    Friend WithEvents mainCmd22 As garvavan.com.Button
    Friend WithEvents mainCmd23 As garvavan.com.Button
    Friend WithEvents mainCmd24 As garvavan.com.Button
    Friend WithEvents mainCmd25 As garvavan.com.Button
    Friend WithEvents mainCmd26 As garvavan.com.Button
    Friend WithEvents mainCmd27 As garvavan.com.Button
    Friend WithEvents mainCmd28 As garvavan.com.Button
    Friend WithEvents mainCmd29 As garvavan.com.Button
    Friend WithEvents mainCmd30 As garvavan.com.Button
    Friend WithEvents mainCmd31 As garvavan.com.Button
    Friend WithEvents mainCmd32 As garvavan.com.Button
    Friend WithEvents mainCmd33 As garvavan.com.Button
    Friend WithEvents mainCmd34 As garvavan.com.Button
    Friend WithEvents mainCmd35 As garvavan.com.Button
    Friend WithEvents mainCmd36 As garvavan.com.Button
    Friend WithEvents mainCmd37 As garvavan.com.Button
    Friend WithEvents subSys As garvavan.com.Button
    Friend WithEvents mainCmd44 As garvavan.com.Button
    Friend WithEvents mainCmd45 As garvavan.com.Button
    Friend WithEvents mainCmd46 As garvavan.com.Button
    Friend WithEvents cmdEnd As garvavan.com.Button
    Friend WithEvents menuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents insFavor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents delFavor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chgBColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents chgFColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents chgPgmNm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents restoreCmd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents goPrv As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents goNext As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents helpMsg1 As System.Windows.Forms.Label
End Class
