<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class main_form
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1, Label2, Label3, Label4 As Label
    Friend WithEvents Button1, Button2, Button3, Button4, Button5 As Button
    Friend WithEvents TextBox1, TextBox2 As TextBox
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents ListBox1, ListBox2, ListBox3, ListBox4, ListBox5, ListBox6, ListBox7, ListBox8, ListBox9, ListBox10, ListBox11 As ListBox

    Private Sub InitializeComponent()
        Me.Label3 = New Label With {.Text = DISC_001, .Location = New Point(12, 9), .AutoSize = True}
        Me.ListBox1 = New ListBox With {.AllowDrop = True, .Location = New Point(12, 30), .Size = New Size(380, 199)}
        Me.ListBox8 = New ListBox With {.Location = New Point(398, 30), .Size = New Size(230, 199)}
        Me.TextBox1 = New TextBox With {.Location = New Point(12, 240), .Size = New Size(526, 20)}
        Me.Button1 = New Button With {.Text = "保存先...", .Location = New Point(544, 238), .Size = New Size(84, 23)}
        Me.Label4 = New Label With {.Text = DISC_002, .Location = New Point(12, 272), .AutoSize = True}
        Me.ComboBox1 = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(12, 292), .Size = New Size(526, 20)}
        Me.Button2 = New Button With {.Text = "既定値", .Location = New Point(544, 290), .Size = New Size(84, 23)}
        Me.TextBox2 = New TextBox With {.Location = New Point(12, 320), .Size = New Size(616, 20)}
        Me.Button3 = New Button With {.Text = "変換", .Location = New Point(12, 352), .Size = New Size(84, 23)}
        Me.Button4 = New Button With {.Text = "クリア", .Location = New Point(102, 352), .Size = New Size(84, 23)}
        Me.Button5 = New Button With {.Text = "中止", .Location = New Point(192, 352), .Size = New Size(84, 23), .Enabled = False}
        Me.Label1 = New Label With {.Location = New Point(12, 386), .Size = New Size(400, 20)}
        Me.Label2 = New Label With {.Location = New Point(418, 386), .Size = New Size(210, 20)}
        Me.ProgressBar1 = New ProgressBar With {.Location = New Point(12, 410), .Size = New Size(616, 23)}
        Me.ListBox2 = New ListBox
        Me.ListBox3 = New ListBox
        Me.ListBox4 = New ListBox
        Me.ListBox5 = New ListBox
        Me.ListBox6 = New ListBox
        Me.ListBox7 = New ListBox
        Me.ListBox9 = New ListBox
        Me.ListBox10 = New ListBox
        Me.ListBox11 = New ListBox
        Me.Controls.AddRange(New Control() {Me.Label3, Me.ListBox1, Me.ListBox8, Me.TextBox1, Me.Button1, Me.Label4, Me.ComboBox1, Me.Button2, _
            Me.TextBox2, Me.Button3, Me.Button4, Me.Button5, Me.Label1, Me.Label2, Me.ProgressBar1})
        Me.ClientSize = New Size(640, 445)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "mp3Converter"
    End Sub
End Class
