<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XtraSetting
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl()
        Me.LayoutControl11 = New DevExpress.XtraLayout.LayoutControl()
        Me.Button_QM_Test = New DevExpress.XtraEditors.SimpleButton()
        Me.qm_password = New DevExpress.XtraEditors.TextEdit()
        Me.qm_username = New DevExpress.XtraEditors.TextEdit()
        Me.Button_QM_Save = New DevExpress.XtraEditors.SimpleButton()
        Me.LayoutControlItem50 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup16 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.qm_username_label = New DevExpress.XtraLayout.LayoutControlItem()
        Me.qm_password_label = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem48 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.EmptySpaceItem2 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.DefaultLookAndFeel1 = New DevExpress.LookAndFeel.DefaultLookAndFeel(Me.components)
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl4.SuspendLayout()
        CType(Me.LayoutControl11, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl11.SuspendLayout()
        CType(Me.qm_password.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.qm_username.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem50, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.qm_username_label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.qm_password_label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem48, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.GroupControl4)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Margin = New System.Windows.Forms.Padding(2)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl1.Root = Me.LayoutControlGroup1
        Me.LayoutControl1.Size = New System.Drawing.Size(409, 274)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'GroupControl4
        '
        Me.GroupControl4.Appearance.BackColor = System.Drawing.Color.White
        Me.GroupControl4.Appearance.Font = New System.Drawing.Font("Calibri", 16.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupControl4.Appearance.Options.UseBackColor = True
        Me.GroupControl4.Appearance.Options.UseFont = True
        Me.GroupControl4.AppearanceCaption.Font = New System.Drawing.Font("Calibri", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupControl4.AppearanceCaption.Options.UseFont = True
        Me.GroupControl4.Controls.Add(Me.LayoutControl11)
        Me.GroupControl4.Location = New System.Drawing.Point(12, 12)
        Me.GroupControl4.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupControl4.Name = "GroupControl4"
        Me.GroupControl4.Size = New System.Drawing.Size(385, 250)
        Me.GroupControl4.TabIndex = 4
        Me.GroupControl4.Text = "Login"
        '
        'LayoutControl11
        '
        Me.LayoutControl11.Controls.Add(Me.Button_QM_Test)
        Me.LayoutControl11.Controls.Add(Me.qm_password)
        Me.LayoutControl11.Controls.Add(Me.qm_username)
        Me.LayoutControl11.Controls.Add(Me.Button_QM_Save)
        Me.LayoutControl11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl11.HiddenItems.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem50})
        Me.LayoutControl11.Location = New System.Drawing.Point(2, 37)
        Me.LayoutControl11.Margin = New System.Windows.Forms.Padding(4)
        Me.LayoutControl11.Name = "LayoutControl11"
        Me.LayoutControl11.Root = Me.LayoutControlGroup16
        Me.LayoutControl11.Size = New System.Drawing.Size(381, 211)
        Me.LayoutControl11.TabIndex = 0
        Me.LayoutControl11.Text = "LayoutControl3"
        '
        'Button_QM_Test
        '
        Me.Button_QM_Test.Appearance.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_QM_Test.Appearance.Options.UseFont = True
        Me.Button_QM_Test.Location = New System.Drawing.Point(12, 168)
        Me.Button_QM_Test.Margin = New System.Windows.Forms.Padding(2)
        Me.Button_QM_Test.Name = "Button_QM_Test"
        Me.Button_QM_Test.Size = New System.Drawing.Size(357, 31)
        Me.Button_QM_Test.StyleController = Me.LayoutControl11
        Me.Button_QM_Test.TabIndex = 18
        Me.Button_QM_Test.Text = "Validate"
        '
        'qm_password
        '
        Me.qm_password.EditValue = ""
        Me.qm_password.Location = New System.Drawing.Point(100, 66)
        Me.qm_password.Margin = New System.Windows.Forms.Padding(4)
        Me.qm_password.Name = "qm_password"
        Me.qm_password.Properties.Appearance.Font = New System.Drawing.Font("Calibri", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.qm_password.Properties.Appearance.Options.UseFont = True
        Me.qm_password.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.qm_password.Size = New System.Drawing.Size(269, 34)
        Me.qm_password.StyleController = Me.LayoutControl11
        Me.qm_password.TabIndex = 2
        Me.qm_password.TabStop = False
        '
        'qm_username
        '
        Me.qm_username.Location = New System.Drawing.Point(100, 12)
        Me.qm_username.Margin = New System.Windows.Forms.Padding(4)
        Me.qm_username.Name = "qm_username"
        Me.qm_username.Properties.Appearance.Font = New System.Drawing.Font("Calibri", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.qm_username.Properties.Appearance.Options.UseFont = True
        Me.qm_username.Size = New System.Drawing.Size(269, 34)
        Me.qm_username.StyleController = Me.LayoutControl11
        Me.qm_username.TabIndex = 1
        Me.qm_username.TabStop = False
        '
        'Button_QM_Save
        '
        Me.Button_QM_Save.Appearance.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_QM_Save.Appearance.Options.UseFont = True
        Me.Button_QM_Save.Location = New System.Drawing.Point(12, 133)
        Me.Button_QM_Save.Margin = New System.Windows.Forms.Padding(4)
        Me.Button_QM_Save.Name = "Button_QM_Save"
        Me.Button_QM_Save.Size = New System.Drawing.Size(357, 31)
        Me.Button_QM_Save.StyleController = Me.LayoutControl11
        Me.Button_QM_Save.TabIndex = 0
        Me.Button_QM_Save.Text = "Save"
        '
        'LayoutControlItem50
        '
        Me.LayoutControlItem50.Location = New System.Drawing.Point(0, 126)
        Me.LayoutControlItem50.Name = "LayoutControlItem22"
        Me.LayoutControlItem50.Size = New System.Drawing.Size(445, 376)
        Me.LayoutControlItem50.TextSize = New System.Drawing.Size(61, 25)
        '
        'LayoutControlGroup16
        '
        Me.LayoutControlGroup16.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[False]
        Me.LayoutControlGroup16.GroupBordersVisible = False
        Me.LayoutControlGroup16.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.qm_username_label, Me.qm_password_label, Me.LayoutControlItem48, Me.LayoutControlItem2, Me.EmptySpaceItem1, Me.EmptySpaceItem2})
        Me.LayoutControlGroup16.Name = "Root"
        Me.LayoutControlGroup16.Size = New System.Drawing.Size(381, 211)
        Me.LayoutControlGroup16.TextVisible = False
        '
        'qm_username_label
        '
        Me.qm_username_label.AppearanceItemCaption.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.qm_username_label.AppearanceItemCaption.Options.UseFont = True
        Me.qm_username_label.Control = Me.qm_username
        Me.qm_username_label.Location = New System.Drawing.Point(0, 0)
        Me.qm_username_label.Name = "qm_username_label"
        Me.qm_username_label.Size = New System.Drawing.Size(361, 38)
        Me.qm_username_label.Text = "Username"
        Me.qm_username_label.TextSize = New System.Drawing.Size(85, 24)
        '
        'qm_password_label
        '
        Me.qm_password_label.AppearanceItemCaption.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.qm_password_label.AppearanceItemCaption.Options.UseFont = True
        Me.qm_password_label.Control = Me.qm_password
        Me.qm_password_label.Location = New System.Drawing.Point(0, 54)
        Me.qm_password_label.Name = "qm_password_label"
        Me.qm_password_label.Size = New System.Drawing.Size(361, 38)
        Me.qm_password_label.Text = "Password"
        Me.qm_password_label.TextSize = New System.Drawing.Size(85, 24)
        '
        'LayoutControlItem48
        '
        Me.LayoutControlItem48.Control = Me.Button_QM_Save
        Me.LayoutControlItem48.Location = New System.Drawing.Point(0, 121)
        Me.LayoutControlItem48.Name = "LayoutControlItem48"
        Me.LayoutControlItem48.Size = New System.Drawing.Size(361, 35)
        Me.LayoutControlItem48.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem48.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.Button_QM_Test
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 156)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(361, 35)
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(0, 38)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(361, 16)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'EmptySpaceItem2
        '
        Me.EmptySpaceItem2.AllowHotTrack = False
        Me.EmptySpaceItem2.Location = New System.Drawing.Point(0, 92)
        Me.EmptySpaceItem2.Name = "EmptySpaceItem2"
        Me.EmptySpaceItem2.Size = New System.Drawing.Size(361, 29)
        Me.EmptySpaceItem2.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[False]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(409, 274)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.GroupControl4
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(389, 254)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'DefaultLookAndFeel1
        '
        Me.DefaultLookAndFeel1.LookAndFeel.SkinName = "Sharp"
        '
        'XtraSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(409, 274)
        Me.Controls.Add(Me.LayoutControl1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.Name = "XtraSetting"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CyraDor Credentials"
        Me.TopMost = True
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl4.ResumeLayout(False)
        CType(Me.LayoutControl11, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl11.ResumeLayout(False)
        CType(Me.qm_password.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.qm_username.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem50, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.qm_username_label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.qm_password_label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem48, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LayoutControl11 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents qm_password As DevExpress.XtraEditors.TextEdit
    Friend WithEvents qm_username As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Button_QM_Save As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LayoutControlItem50 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlGroup16 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents qm_username_label As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents qm_password_label As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem48 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents Button_QM_Test As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents DefaultLookAndFeel1 As DevExpress.LookAndFeel.DefaultLookAndFeel
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents EmptySpaceItem2 As DevExpress.XtraLayout.EmptySpaceItem
End Class
