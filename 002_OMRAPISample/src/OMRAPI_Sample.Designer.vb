<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OMRAPI_Sample
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コードエディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OMRAPI_Sample))
        Me.RICH_TEXT_BOX = New System.Windows.Forms.RichTextBox
        Me.B_MARK_ONLY = New System.Windows.Forms.Button
        Me.B_QUIT = New System.Windows.Forms.Button
        Me.CHECK_PRINT = New System.Windows.Forms.CheckBox
        Me.CHECK_BARCODE = New System.Windows.Forms.CheckBox
        Me.G_READ = New System.Windows.Forms.GroupBox
        Me.G_READ.SuspendLayout()
        Me.SuspendLayout()
        '
        'RICH_TEXT_BOX
        '
        resources.ApplyResources(Me.RICH_TEXT_BOX, "RICH_TEXT_BOX")
        Me.RICH_TEXT_BOX.Name = "RICH_TEXT_BOX"
        '
        'B_MARK_ONLY
        '
        resources.ApplyResources(Me.B_MARK_ONLY, "B_MARK_ONLY")
        Me.B_MARK_ONLY.Name = "B_MARK_ONLY"
        Me.B_MARK_ONLY.UseVisualStyleBackColor = True
        '
        'B_QUIT
        '
        resources.ApplyResources(Me.B_QUIT, "B_QUIT")
        Me.B_QUIT.Name = "B_QUIT"
        Me.B_QUIT.UseVisualStyleBackColor = True
        '
        'CHECK_PRINT
        '
        resources.ApplyResources(Me.CHECK_PRINT, "CHECK_PRINT")
        Me.CHECK_PRINT.Name = "CHECK_PRINT"
        Me.CHECK_PRINT.UseVisualStyleBackColor = True
        '
        'CHECK_BARCODE
        '
        resources.ApplyResources(Me.CHECK_BARCODE, "CHECK_BARCODE")
        Me.CHECK_BARCODE.Name = "CHECK_BARCODE"
        Me.CHECK_BARCODE.UseVisualStyleBackColor = True
        '
        'G_READ
        '
        Me.G_READ.Controls.Add(Me.CHECK_PRINT)
        Me.G_READ.Controls.Add(Me.B_MARK_ONLY)
        Me.G_READ.Controls.Add(Me.CHECK_BARCODE)
        resources.ApplyResources(Me.G_READ, "G_READ")
        Me.G_READ.Name = "G_READ"
        Me.G_READ.TabStop = False
        '
        'OMRAPI_Sample
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.B_QUIT)
        Me.Controls.Add(Me.RICH_TEXT_BOX)
        Me.Controls.Add(Me.G_READ)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OMRAPI_Sample"
        Me.G_READ.ResumeLayout(False)
        Me.G_READ.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RICH_TEXT_BOX As System.Windows.Forms.RichTextBox
    Friend WithEvents B_MARK_ONLY As System.Windows.Forms.Button
    Friend WithEvents B_QUIT As System.Windows.Forms.Button
    Friend WithEvents CHECK_PRINT As System.Windows.Forms.CheckBox
    Friend WithEvents CHECK_BARCODE As System.Windows.Forms.CheckBox
    Friend WithEvents G_READ As System.Windows.Forms.GroupBox

End Class
