<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.btnExStart1 = New System.Windows.Forms.Button()
        Me.btnExEnd1 = New System.Windows.Forms.Button()
        Me.btnChtEnd1 = New System.Windows.Forms.Button()
        Me.btnChtStart1 = New System.Windows.Forms.Button()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.btnExStart2 = New System.Windows.Forms.Button()
        Me.btnExEnd2 = New System.Windows.Forms.Button()
        Me.btnChtEnd2 = New System.Windows.Forms.Button()
        Me.btnChtStart2 = New System.Windows.Forms.Button()
        Me.RichTextBox2 = New System.Windows.Forms.RichTextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.btnExStart3 = New System.Windows.Forms.Button()
        Me.btnExEnd3 = New System.Windows.Forms.Button()
        Me.btnChtEnd3 = New System.Windows.Forms.Button()
        Me.btnChtStart3 = New System.Windows.Forms.Button()
        Me.RichTextBox3 = New System.Windows.Forms.RichTextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.DataGridView3 = New System.Windows.Forms.DataGridView()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.btnExStart4 = New System.Windows.Forms.Button()
        Me.btnExEnd4 = New System.Windows.Forms.Button()
        Me.btnChtEnd4 = New System.Windows.Forms.Button()
        Me.btnChtStart4 = New System.Windows.Forms.Button()
        Me.RichTextBox4 = New System.Windows.Forms.RichTextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.DataGridView4 = New System.Windows.Forms.DataGridView()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.btnExStart5 = New System.Windows.Forms.Button()
        Me.btnExEnd5 = New System.Windows.Forms.Button()
        Me.btnChtEnd5 = New System.Windows.Forms.Button()
        Me.btnChtStart5 = New System.Windows.Forms.Button()
        Me.RichTextBox5 = New System.Windows.Forms.RichTextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.DataGridView5 = New System.Windows.Forms.DataGridView()
        Me.btnExStart0 = New System.Windows.Forms.Button()
        Me.btnChtStart0 = New System.Windows.Forms.Button()
        Me.btnExEnd0 = New System.Windows.Forms.Button()
        Me.btnChtEnd0 = New System.Windows.Forms.Button()
        Me.btnEnd = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        CType(Me.DataGridView4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        CType(Me.DataGridView5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Location = New System.Drawing.Point(5, 50)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(901, 541)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnExStart1)
        Me.TabPage1.Controls.Add(Me.btnExEnd1)
        Me.TabPage1.Controls.Add(Me.btnChtEnd1)
        Me.TabPage1.Controls.Add(Me.btnChtStart1)
        Me.TabPage1.Controls.Add(Me.RichTextBox1)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.DataGridView1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(893, 515)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "クラス1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnExStart1
        '
        Me.btnExStart1.Location = New System.Drawing.Point(103, 14)
        Me.btnExStart1.Name = "btnExStart1"
        Me.btnExStart1.Size = New System.Drawing.Size(90, 23)
        Me.btnExStart1.TabIndex = 13
        Me.btnExStart1.Tag = "1"
        Me.btnExStart1.Text = "実 験 開 始"
        Me.btnExStart1.UseVisualStyleBackColor = True
        '
        'btnExEnd1
        '
        Me.btnExEnd1.Location = New System.Drawing.Point(215, 14)
        Me.btnExEnd1.Name = "btnExEnd1"
        Me.btnExEnd1.Size = New System.Drawing.Size(93, 22)
        Me.btnExEnd1.TabIndex = 12
        Me.btnExEnd1.Tag = "1"
        Me.btnExEnd1.Text = "実 験 終 了"
        Me.btnExEnd1.UseVisualStyleBackColor = True
        '
        'btnChtEnd1
        '
        Me.btnChtEnd1.Location = New System.Drawing.Point(686, 12)
        Me.btnChtEnd1.Name = "btnChtEnd1"
        Me.btnChtEnd1.Size = New System.Drawing.Size(91, 25)
        Me.btnChtEnd1.TabIndex = 10
        Me.btnChtEnd1.Tag = "1"
        Me.btnChtEnd1.Text = "チャット終了"
        Me.btnChtEnd1.UseVisualStyleBackColor = True
        '
        'btnChtStart1
        '
        Me.btnChtStart1.Location = New System.Drawing.Point(578, 12)
        Me.btnChtStart1.Name = "btnChtStart1"
        Me.btnChtStart1.Size = New System.Drawing.Size(91, 25)
        Me.btnChtStart1.TabIndex = 11
        Me.btnChtStart1.Tag = "1"
        Me.btnChtStart1.Text = "チャット開始"
        Me.btnChtStart1.UseVisualStyleBackColor = True
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Location = New System.Drawing.Point(489, 46)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(398, 463)
        Me.RichTextBox1.TabIndex = 9
        Me.RichTextBox1.Text = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(488, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 12)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "チャットモニター"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 12)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "進捗モニター"
        '
        'DataGridView1
        '
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(11, 45)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowTemplate.Height = 21
        Me.DataGridView1.Size = New System.Drawing.Size(456, 464)
        Me.DataGridView1.TabIndex = 6
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.btnExStart2)
        Me.TabPage2.Controls.Add(Me.btnExEnd2)
        Me.TabPage2.Controls.Add(Me.btnChtEnd2)
        Me.TabPage2.Controls.Add(Me.btnChtStart2)
        Me.TabPage2.Controls.Add(Me.RichTextBox2)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.DataGridView2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(893, 515)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "クラス2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'btnExStart2
        '
        Me.btnExStart2.Location = New System.Drawing.Point(103, 14)
        Me.btnExStart2.Name = "btnExStart2"
        Me.btnExStart2.Size = New System.Drawing.Size(90, 23)
        Me.btnExStart2.TabIndex = 13
        Me.btnExStart2.Tag = "2"
        Me.btnExStart2.Text = "実 験 開 始"
        Me.btnExStart2.UseVisualStyleBackColor = True
        '
        'btnExEnd2
        '
        Me.btnExEnd2.Location = New System.Drawing.Point(215, 14)
        Me.btnExEnd2.Name = "btnExEnd2"
        Me.btnExEnd2.Size = New System.Drawing.Size(93, 22)
        Me.btnExEnd2.TabIndex = 12
        Me.btnExEnd2.Tag = "2"
        Me.btnExEnd2.Text = "実 験 終 了"
        Me.btnExEnd2.UseVisualStyleBackColor = True
        '
        'btnChtEnd2
        '
        Me.btnChtEnd2.Location = New System.Drawing.Point(690, 14)
        Me.btnChtEnd2.Name = "btnChtEnd2"
        Me.btnChtEnd2.Size = New System.Drawing.Size(91, 25)
        Me.btnChtEnd2.TabIndex = 10
        Me.btnChtEnd2.Tag = "2"
        Me.btnChtEnd2.Text = "チャット終了"
        Me.btnChtEnd2.UseVisualStyleBackColor = True
        '
        'btnChtStart2
        '
        Me.btnChtStart2.Location = New System.Drawing.Point(582, 14)
        Me.btnChtStart2.Name = "btnChtStart2"
        Me.btnChtStart2.Size = New System.Drawing.Size(91, 25)
        Me.btnChtStart2.TabIndex = 11
        Me.btnChtStart2.Tag = "2"
        Me.btnChtStart2.Text = "チャット開始"
        Me.btnChtStart2.UseVisualStyleBackColor = True
        '
        'RichTextBox2
        '
        Me.RichTextBox2.Location = New System.Drawing.Point(489, 45)
        Me.RichTextBox2.Name = "RichTextBox2"
        Me.RichTextBox2.Size = New System.Drawing.Size(398, 452)
        Me.RichTextBox2.TabIndex = 9
        Me.RichTextBox2.Text = ""
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(492, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(73, 12)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "チャットモニター"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(18, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(65, 12)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "進捗モニター"
        '
        'DataGridView2
        '
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView2.Location = New System.Drawing.Point(11, 45)
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.RowTemplate.Height = 21
        Me.DataGridView2.Size = New System.Drawing.Size(456, 453)
        Me.DataGridView2.TabIndex = 6
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.btnExStart3)
        Me.TabPage3.Controls.Add(Me.btnExEnd3)
        Me.TabPage3.Controls.Add(Me.btnChtEnd3)
        Me.TabPage3.Controls.Add(Me.btnChtStart3)
        Me.TabPage3.Controls.Add(Me.RichTextBox3)
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Controls.Add(Me.Label6)
        Me.TabPage3.Controls.Add(Me.DataGridView3)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(893, 515)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "クラス3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'btnExStart3
        '
        Me.btnExStart3.Location = New System.Drawing.Point(103, 14)
        Me.btnExStart3.Name = "btnExStart3"
        Me.btnExStart3.Size = New System.Drawing.Size(90, 23)
        Me.btnExStart3.TabIndex = 13
        Me.btnExStart3.Tag = "3"
        Me.btnExStart3.Text = "実 験 開 始"
        Me.btnExStart3.UseVisualStyleBackColor = True
        '
        'btnExEnd3
        '
        Me.btnExEnd3.Location = New System.Drawing.Point(215, 14)
        Me.btnExEnd3.Name = "btnExEnd3"
        Me.btnExEnd3.Size = New System.Drawing.Size(93, 22)
        Me.btnExEnd3.TabIndex = 12
        Me.btnExEnd3.Tag = "3"
        Me.btnExEnd3.Text = "実 験 終 了"
        Me.btnExEnd3.UseVisualStyleBackColor = True
        '
        'btnChtEnd3
        '
        Me.btnChtEnd3.Location = New System.Drawing.Point(692, 11)
        Me.btnChtEnd3.Name = "btnChtEnd3"
        Me.btnChtEnd3.Size = New System.Drawing.Size(91, 25)
        Me.btnChtEnd3.TabIndex = 10
        Me.btnChtEnd3.Tag = "3"
        Me.btnChtEnd3.Text = "チャット終了"
        Me.btnChtEnd3.UseVisualStyleBackColor = True
        '
        'btnChtStart3
        '
        Me.btnChtStart3.Location = New System.Drawing.Point(584, 11)
        Me.btnChtStart3.Name = "btnChtStart3"
        Me.btnChtStart3.Size = New System.Drawing.Size(91, 25)
        Me.btnChtStart3.TabIndex = 11
        Me.btnChtStart3.Tag = "3"
        Me.btnChtStart3.Text = "チャット開始"
        Me.btnChtStart3.UseVisualStyleBackColor = True
        '
        'RichTextBox3
        '
        Me.RichTextBox3.Location = New System.Drawing.Point(489, 45)
        Me.RichTextBox3.Name = "RichTextBox3"
        Me.RichTextBox3.Size = New System.Drawing.Size(398, 452)
        Me.RichTextBox3.TabIndex = 9
        Me.RichTextBox3.Text = ""
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(494, 17)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(73, 12)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "チャットモニター"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(18, 20)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(65, 12)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "進捗モニター"
        '
        'DataGridView3
        '
        Me.DataGridView3.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView3.Location = New System.Drawing.Point(11, 45)
        Me.DataGridView3.Name = "DataGridView3"
        Me.DataGridView3.RowTemplate.Height = 21
        Me.DataGridView3.Size = New System.Drawing.Size(456, 453)
        Me.DataGridView3.TabIndex = 6
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.btnExStart4)
        Me.TabPage4.Controls.Add(Me.btnExEnd4)
        Me.TabPage4.Controls.Add(Me.btnChtEnd4)
        Me.TabPage4.Controls.Add(Me.btnChtStart4)
        Me.TabPage4.Controls.Add(Me.RichTextBox4)
        Me.TabPage4.Controls.Add(Me.Label7)
        Me.TabPage4.Controls.Add(Me.Label8)
        Me.TabPage4.Controls.Add(Me.DataGridView4)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(893, 515)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "クラス4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'btnExStart4
        '
        Me.btnExStart4.Location = New System.Drawing.Point(103, 14)
        Me.btnExStart4.Name = "btnExStart4"
        Me.btnExStart4.Size = New System.Drawing.Size(90, 23)
        Me.btnExStart4.TabIndex = 13
        Me.btnExStart4.Tag = "4"
        Me.btnExStart4.Text = "実 験 開 始"
        Me.btnExStart4.UseVisualStyleBackColor = True
        '
        'btnExEnd4
        '
        Me.btnExEnd4.Location = New System.Drawing.Point(215, 14)
        Me.btnExEnd4.Name = "btnExEnd4"
        Me.btnExEnd4.Size = New System.Drawing.Size(93, 22)
        Me.btnExEnd4.TabIndex = 12
        Me.btnExEnd4.Tag = "4"
        Me.btnExEnd4.Text = "実 験 終 了"
        Me.btnExEnd4.UseVisualStyleBackColor = True
        '
        'btnChtEnd4
        '
        Me.btnChtEnd4.Location = New System.Drawing.Point(689, 11)
        Me.btnChtEnd4.Name = "btnChtEnd4"
        Me.btnChtEnd4.Size = New System.Drawing.Size(91, 25)
        Me.btnChtEnd4.TabIndex = 10
        Me.btnChtEnd4.Tag = "4"
        Me.btnChtEnd4.Text = "チャット終了"
        Me.btnChtEnd4.UseVisualStyleBackColor = True
        '
        'btnChtStart4
        '
        Me.btnChtStart4.Location = New System.Drawing.Point(581, 11)
        Me.btnChtStart4.Name = "btnChtStart4"
        Me.btnChtStart4.Size = New System.Drawing.Size(91, 25)
        Me.btnChtStart4.TabIndex = 11
        Me.btnChtStart4.Tag = "4"
        Me.btnChtStart4.Text = "チャット開始"
        Me.btnChtStart4.UseVisualStyleBackColor = True
        '
        'RichTextBox4
        '
        Me.RichTextBox4.Location = New System.Drawing.Point(489, 46)
        Me.RichTextBox4.Name = "RichTextBox4"
        Me.RichTextBox4.Size = New System.Drawing.Size(398, 452)
        Me.RichTextBox4.TabIndex = 9
        Me.RichTextBox4.Text = ""
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(491, 17)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(73, 12)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "チャットモニター"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(18, 20)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(65, 12)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "進捗モニター"
        '
        'DataGridView4
        '
        Me.DataGridView4.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView4.Location = New System.Drawing.Point(11, 45)
        Me.DataGridView4.Name = "DataGridView4"
        Me.DataGridView4.RowTemplate.Height = 21
        Me.DataGridView4.Size = New System.Drawing.Size(456, 453)
        Me.DataGridView4.TabIndex = 6
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.btnExStart5)
        Me.TabPage5.Controls.Add(Me.btnExEnd5)
        Me.TabPage5.Controls.Add(Me.btnChtEnd5)
        Me.TabPage5.Controls.Add(Me.btnChtStart5)
        Me.TabPage5.Controls.Add(Me.RichTextBox5)
        Me.TabPage5.Controls.Add(Me.Label9)
        Me.TabPage5.Controls.Add(Me.Label10)
        Me.TabPage5.Controls.Add(Me.DataGridView5)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(893, 515)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "クラス5"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'btnExStart5
        '
        Me.btnExStart5.Location = New System.Drawing.Point(103, 14)
        Me.btnExStart5.Name = "btnExStart5"
        Me.btnExStart5.Size = New System.Drawing.Size(90, 23)
        Me.btnExStart5.TabIndex = 13
        Me.btnExStart5.Tag = "5"
        Me.btnExStart5.Text = "実 験 開 始"
        Me.btnExStart5.UseVisualStyleBackColor = True
        '
        'btnExEnd5
        '
        Me.btnExEnd5.Location = New System.Drawing.Point(215, 14)
        Me.btnExEnd5.Name = "btnExEnd5"
        Me.btnExEnd5.Size = New System.Drawing.Size(93, 22)
        Me.btnExEnd5.TabIndex = 12
        Me.btnExEnd5.Tag = "5"
        Me.btnExEnd5.Text = "実 験 終 了"
        Me.btnExEnd5.UseVisualStyleBackColor = True
        '
        'btnChtEnd5
        '
        Me.btnChtEnd5.Location = New System.Drawing.Point(690, 14)
        Me.btnChtEnd5.Name = "btnChtEnd5"
        Me.btnChtEnd5.Size = New System.Drawing.Size(91, 25)
        Me.btnChtEnd5.TabIndex = 10
        Me.btnChtEnd5.Tag = "5"
        Me.btnChtEnd5.Text = "チャット終了"
        Me.btnChtEnd5.UseVisualStyleBackColor = True
        '
        'btnChtStart5
        '
        Me.btnChtStart5.Location = New System.Drawing.Point(582, 14)
        Me.btnChtStart5.Name = "btnChtStart5"
        Me.btnChtStart5.Size = New System.Drawing.Size(91, 25)
        Me.btnChtStart5.TabIndex = 11
        Me.btnChtStart5.Tag = "5"
        Me.btnChtStart5.Text = "チャット開始"
        Me.btnChtStart5.UseVisualStyleBackColor = True
        '
        'RichTextBox5
        '
        Me.RichTextBox5.Location = New System.Drawing.Point(489, 45)
        Me.RichTextBox5.Name = "RichTextBox5"
        Me.RichTextBox5.Size = New System.Drawing.Size(398, 452)
        Me.RichTextBox5.TabIndex = 9
        Me.RichTextBox5.Text = ""
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(492, 20)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(73, 12)
        Me.Label9.TabIndex = 7
        Me.Label9.Text = "チャットモニター"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(18, 20)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(65, 12)
        Me.Label10.TabIndex = 8
        Me.Label10.Text = "進捗モニター"
        '
        'DataGridView5
        '
        Me.DataGridView5.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView5.Location = New System.Drawing.Point(11, 45)
        Me.DataGridView5.Name = "DataGridView5"
        Me.DataGridView5.RowTemplate.Height = 21
        Me.DataGridView5.Size = New System.Drawing.Size(456, 453)
        Me.DataGridView5.TabIndex = 6
        '
        'btnExStart0
        '
        Me.btnExStart0.Location = New System.Drawing.Point(16, 12)
        Me.btnExStart0.Name = "btnExStart0"
        Me.btnExStart0.Size = New System.Drawing.Size(106, 28)
        Me.btnExStart0.TabIndex = 1
        Me.btnExStart0.Tag = "0"
        Me.btnExStart0.Text = "全クラス実験開始"
        Me.btnExStart0.UseVisualStyleBackColor = True
        '
        'btnChtStart0
        '
        Me.btnChtStart0.Location = New System.Drawing.Point(357, 12)
        Me.btnChtStart0.Name = "btnChtStart0"
        Me.btnChtStart0.Size = New System.Drawing.Size(119, 28)
        Me.btnChtStart0.TabIndex = 1
        Me.btnChtStart0.Tag = "0"
        Me.btnChtStart0.Text = "全クラスチャット開始"
        Me.btnChtStart0.UseVisualStyleBackColor = True
        '
        'btnExEnd0
        '
        Me.btnExEnd0.Location = New System.Drawing.Point(128, 12)
        Me.btnExEnd0.Name = "btnExEnd0"
        Me.btnExEnd0.Size = New System.Drawing.Size(106, 28)
        Me.btnExEnd0.TabIndex = 1
        Me.btnExEnd0.Tag = "0"
        Me.btnExEnd0.Text = "全クラス実験終了"
        Me.btnExEnd0.UseVisualStyleBackColor = True
        '
        'btnChtEnd0
        '
        Me.btnChtEnd0.Location = New System.Drawing.Point(498, 12)
        Me.btnChtEnd0.Name = "btnChtEnd0"
        Me.btnChtEnd0.Size = New System.Drawing.Size(119, 28)
        Me.btnChtEnd0.TabIndex = 1
        Me.btnChtEnd0.Tag = "0"
        Me.btnChtEnd0.Text = "全クラスチャット終了"
        Me.btnChtEnd0.UseVisualStyleBackColor = True
        '
        'btnEnd
        '
        Me.btnEnd.Location = New System.Drawing.Point(681, 12)
        Me.btnEnd.Name = "btnEnd"
        Me.btnEnd.Size = New System.Drawing.Size(109, 28)
        Me.btnEnd.TabIndex = 2
        Me.btnEnd.Text = "終 了"
        Me.btnEnd.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(912, 609)
        Me.Controls.Add(Me.btnEnd)
        Me.Controls.Add(Me.btnChtEnd0)
        Me.Controls.Add(Me.btnChtStart0)
        Me.Controls.Add(Me.btnExEnd0)
        Me.Controls.Add(Me.btnExStart0)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "Form1"
        Me.Text = "Collective Decision-Making System Server"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        CType(Me.DataGridView4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        CType(Me.DataGridView5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents btnExStart1 As System.Windows.Forms.Button
    Friend WithEvents btnExEnd1 As System.Windows.Forms.Button
    Friend WithEvents btnChtEnd1 As System.Windows.Forms.Button
    Friend WithEvents btnChtStart1 As System.Windows.Forms.Button
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnExStart2 As System.Windows.Forms.Button
    Friend WithEvents btnExEnd2 As System.Windows.Forms.Button
    Friend WithEvents btnChtEnd2 As System.Windows.Forms.Button
    Friend WithEvents btnChtStart2 As System.Windows.Forms.Button
    Friend WithEvents RichTextBox2 As System.Windows.Forms.RichTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents btnExStart3 As System.Windows.Forms.Button
    Friend WithEvents btnExEnd3 As System.Windows.Forms.Button
    Friend WithEvents btnChtEnd3 As System.Windows.Forms.Button
    Friend WithEvents btnChtStart3 As System.Windows.Forms.Button
    Friend WithEvents RichTextBox3 As System.Windows.Forms.RichTextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents DataGridView3 As System.Windows.Forms.DataGridView
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents btnExStart4 As System.Windows.Forms.Button
    Friend WithEvents btnExEnd4 As System.Windows.Forms.Button
    Friend WithEvents btnChtEnd4 As System.Windows.Forms.Button
    Friend WithEvents btnChtStart4 As System.Windows.Forms.Button
    Friend WithEvents RichTextBox4 As System.Windows.Forms.RichTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents DataGridView4 As System.Windows.Forms.DataGridView
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents btnExStart5 As System.Windows.Forms.Button
    Friend WithEvents btnExEnd5 As System.Windows.Forms.Button
    Friend WithEvents btnChtEnd5 As System.Windows.Forms.Button
    Friend WithEvents btnChtStart5 As System.Windows.Forms.Button
    Friend WithEvents RichTextBox5 As System.Windows.Forms.RichTextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents DataGridView5 As System.Windows.Forms.DataGridView
    Friend WithEvents btnExStart As System.Windows.Forms.Button
    Friend WithEvents btnChtStart0 As System.Windows.Forms.Button
    Friend WithEvents btnExEnd0 As System.Windows.Forms.Button
    Friend WithEvents btnChtEnd0 As System.Windows.Forms.Button
    Friend WithEvents btnExStart0 As System.Windows.Forms.Button
    Friend WithEvents btnEnd As System.Windows.Forms.Button

End Class
