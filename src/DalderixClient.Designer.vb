Imports OpenNETCF.Net
Imports OpenNETCF.Net.Ftp
Imports System.IO
Imports OpenNETCF.Windows.Forms
Imports System.Net.Sockets
Partial Public Class DalderixClient
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Private Sub InitializeComponent()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem30 = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.TextBox9 = New System.Windows.Forms.TextBox
        Me.MainMenu6 = New System.Windows.Forms.MainMenu
        Me.MenuItem27 = New System.Windows.Forms.MenuItem
        Me.MenuItem36 = New System.Windows.Forms.MenuItem
        Me.MenuItem35 = New System.Windows.Forms.MenuItem
        Me.MenuItem26 = New System.Windows.Forms.MenuItem
        Me.MenuItem29 = New System.Windows.Forms.MenuItem
        Me.MenuItem24 = New System.Windows.Forms.MenuItem
        Me.MenuItem23 = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuItem32 = New System.Windows.Forms.MenuItem
        Me.MenuItem33 = New System.Windows.Forms.MenuItem
        Me.MenuItem34 = New System.Windows.Forms.MenuItem
        Me.TextBox6 = New System.Windows.Forms.TextBox
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
        Me.VScrollBar2 = New System.Windows.Forms.VScrollBar
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.TextBox15 = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.PanelP2 = New System.Windows.Forms.Panel
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.PanelP1 = New System.Windows.Forms.Panel
        Me.Label18 = New System.Windows.Forms.Label
        Me.TextBox5 = New System.Windows.Forms.TextBox
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MainMenu3 = New System.Windows.Forms.MainMenu
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem18 = New System.Windows.Forms.MenuItem
        Me.MenuItem19 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem21 = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.MenuItem53 = New System.Windows.Forms.MenuItem
        Me.MenuItem55 = New System.Windows.Forms.MenuItem
        Me.MenuItem56 = New System.Windows.Forms.MenuItem
        Me.MenuItem57 = New System.Windows.Forms.MenuItem
        Me.MenuItem58 = New System.Windows.Forms.MenuItem
        Me.MenuItem59 = New System.Windows.Forms.MenuItem
        Me.MenuItem60 = New System.Windows.Forms.MenuItem
        Me.MenuItem61 = New System.Windows.Forms.MenuItem
        Me.MenuItem62 = New System.Windows.Forms.MenuItem
        Me.MenuItem63 = New System.Windows.Forms.MenuItem
        Me.MenuItem17 = New System.Windows.Forms.MenuItem
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuItem28 = New System.Windows.Forms.MenuItem
        Me.MainMenu2 = New System.Windows.Forms.MainMenu
        Me.MainMenu5 = New System.Windows.Forms.MainMenu
        Me.MenuItem16 = New System.Windows.Forms.MenuItem
        Me.MainMenu4 = New System.Windows.Forms.MainMenu
        Me.MenuItem20 = New System.Windows.Forms.MenuItem
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.MainMenu102 = New System.Windows.Forms.MainMenu
        Me.MenuItem106 = New System.Windows.Forms.MenuItem
        Me.MenuItem107 = New System.Windows.Forms.MenuItem
        Me.MainMenu101 = New System.Windows.Forms.MainMenu
        Me.MenuItem101 = New System.Windows.Forms.MenuItem
        Me.MenuItem102 = New System.Windows.Forms.MenuItem
        Me.MenuItem103 = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.MenuItem104 = New System.Windows.Forms.MenuItem
        Me.MenuItem22 = New System.Windows.Forms.MenuItem
        Me.MenuItem105 = New System.Windows.Forms.MenuItem
        Me.Panel101 = New System.Windows.Forms.Panel
        Me.Label105 = New System.Windows.Forms.Label
        Me.Label104 = New System.Windows.Forms.Label
        Me.Label103 = New System.Windows.Forms.Label
        Me.Label102 = New System.Windows.Forms.Label
        Me.Label101 = New System.Windows.Forms.Label
        Me.Label106 = New System.Windows.Forms.Label
        Me.TextBox102 = New System.Windows.Forms.TextBox
        Me.CheckBox101 = New System.Windows.Forms.CheckBox
        Me.TextBox103 = New System.Windows.Forms.TextBox
        Me.TextBox101 = New System.Windows.Forms.TextBox
        Me.Button4 = New System.Windows.Forms.Button
        Me.ListView101 = New System.Windows.Forms.ListView
        Me.ListBox101 = New System.Windows.Forms.ListBox
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "All unselected"
        '
        'MenuItem8
        '
        Me.MenuItem8.Text = "View image(>= 100K)"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "All selected"
        '
        'MenuItem30
        '
        Me.MenuItem30.Text = "-"
        '
        'MenuItem11
        '
        Me.MenuItem11.Text = "Upload"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Label10)
        Me.Panel4.Controls.Add(Me.Label9)
        Me.Panel4.Controls.Add(Me.TextBox9)
        Me.Panel4.Location = New System.Drawing.Point(282, 8)
        Me.Panel4.Size = New System.Drawing.Size(240, 268)
        Me.Panel4.Visible = False
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label10.ForeColor = System.Drawing.Color.Red
        Me.Label10.Location = New System.Drawing.Point(3, 36)
        Me.Label10.Size = New System.Drawing.Size(234, 20)
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label9.ForeColor = System.Drawing.Color.Black
        Me.Label9.Location = New System.Drawing.Point(3, 68)
        Me.Label9.Size = New System.Drawing.Size(234, 20)
        Me.Label9.Text = "Download IP address"
        '
        'TextBox9
        '
        Me.TextBox9.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.TextBox9.ForeColor = System.Drawing.Color.Black
        Me.TextBox9.Location = New System.Drawing.Point(3, 94)
        Me.TextBox9.Size = New System.Drawing.Size(234, 25)
        Me.TextBox9.Text = "TextBox81"
        '
        'MainMenu6
        '
        Me.MainMenu6.MenuItems.Add(Me.MenuItem27)
        Me.MainMenu6.MenuItems.Add(Me.MenuItem36)
        '
        'MenuItem27
        '
        Me.MenuItem27.Text = "Done"
        '
        'MenuItem36
        '
        Me.MenuItem36.Text = "OK"
        '
        'MenuItem35
        '
        Me.MenuItem35.Text = "all unselected"
        '
        'MenuItem26
        '
        Me.MenuItem26.Text = "Delete"
        '
        'MenuItem29
        '
        Me.MenuItem29.Text = "rename"
        '
        'MenuItem24
        '
        Me.MenuItem24.Text = "Download"
        '
        'MenuItem23
        '
        Me.MenuItem23.MenuItems.Add(Me.MenuItem24)
        Me.MenuItem23.MenuItems.Add(Me.MenuItem12)
        Me.MenuItem23.MenuItems.Add(Me.MenuItem34)
        Me.MenuItem23.MenuItems.Add(Me.MenuItem35)
        Me.MenuItem23.MenuItems.Add(Me.MenuItem30)
        Me.MenuItem23.MenuItems.Add(Me.MenuItem11)
        Me.MenuItem23.MenuItems.Add(Me.MenuItem3)
        Me.MenuItem23.MenuItems.Add(Me.MenuItem5)
        Me.MenuItem23.MenuItems.Add(Me.MenuItem8)
        Me.MenuItem23.Text = "Menu"
        '
        'MenuItem12
        '
        Me.MenuItem12.MenuItems.Add(Me.MenuItem26)
        Me.MenuItem12.MenuItems.Add(Me.MenuItem29)
        Me.MenuItem12.MenuItems.Add(Me.MenuItem32)
        Me.MenuItem12.MenuItems.Add(Me.MenuItem33)
        Me.MenuItem12.Text = "File"
        '
        'MenuItem32
        '
        Me.MenuItem32.Text = "Createdirectory"
        '
        'MenuItem33
        '
        Me.MenuItem33.Text = "RemoveDirectory"
        '
        'MenuItem34
        '
        Me.MenuItem34.Text = "All selected"
        '
        'TextBox6
        '
        Me.TextBox6.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.TextBox6.Location = New System.Drawing.Point(0, 0)
        Me.TextBox6.Multiline = True
        Me.TextBox6.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBox6.Size = New System.Drawing.Size(240, 264)
        '
        'VScrollBar1
        '
        Me.VScrollBar1.LargeChange = 6
        Me.VScrollBar1.Location = New System.Drawing.Point(224, 128)
        Me.VScrollBar1.Size = New System.Drawing.Size(16, 128)
        '
        'HScrollBar1
        '
        Me.HScrollBar1.LargeChange = 1
        Me.HScrollBar1.Location = New System.Drawing.Point(0, 256)
        Me.HScrollBar1.Maximum = 1
        Me.HScrollBar1.Size = New System.Drawing.Size(240, 12)
        '
        'VScrollBar2
        '
        Me.VScrollBar2.LargeChange = 6
        Me.VScrollBar2.Location = New System.Drawing.Point(224, 0)
        Me.VScrollBar2.Size = New System.Drawing.Size(16, 128)
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label19)
        Me.Panel3.Controls.Add(Me.Label8)
        Me.Panel3.Controls.Add(Me.Label11)
        Me.Panel3.Controls.Add(Me.Label12)
        Me.Panel3.Controls.Add(Me.Label13)
        Me.Panel3.Location = New System.Drawing.Point(579, 8)
        Me.Panel3.Size = New System.Drawing.Size(240, 268)
        Me.Panel3.Visible = False
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label19.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label19.Location = New System.Drawing.Point(8, 95)
        Me.Label19.Size = New System.Drawing.Size(224, 77)
        Me.Label19.Text = "DalderixPurchase Professional v.1.0.200607"
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label8.Location = New System.Drawing.Point(34, 181)
        Me.Label8.Size = New System.Drawing.Size(176, 22)
        Me.Label8.Text = "Econding:UTF-8"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label11.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label11.Location = New System.Drawing.Point(8, 44)
        Me.Label11.Size = New System.Drawing.Size(224, 36)
        Me.Label11.Text = "DalderixPurchase Professional v.1.0.200607"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label12.ForeColor = System.Drawing.Color.Red
        Me.Label12.Location = New System.Drawing.Point(8, 203)
        Me.Label12.Size = New System.Drawing.Size(224, 47)
        Me.Label12.Text = "Key in the correct translation please."
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Arial", 14.0!, System.Drawing.FontStyle.Regular)
        Me.Label13.Location = New System.Drawing.Point(8, 12)
        Me.Label13.Size = New System.Drawing.Size(228, 22)
        Me.Label13.Text = "Language translation"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label5.Location = New System.Drawing.Point(0, 122)
        Me.Label5.Size = New System.Drawing.Size(240, 22)
        Me.Label5.Text = "Enter your registration key"
        '
        'TextBox15
        '
        Me.TextBox15.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.TextBox15.Location = New System.Drawing.Point(0, 147)
        Me.TextBox15.Size = New System.Drawing.Size(238, 25)
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label7.Location = New System.Drawing.Point(0, 75)
        Me.Label7.Size = New System.Drawing.Size(240, 22)
        Me.Label7.Text = "www.ftpvendor.example"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.TextBox6)
        Me.Panel5.Controls.Add(Me.PictureBox4)
        Me.Panel5.Location = New System.Drawing.Point(266, 307)
        Me.Panel5.Size = New System.Drawing.Size(240, 268)
        Me.Panel5.Visible = False
        '
        'PictureBox4
        '
        Me.PictureBox4.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox4.Size = New System.Drawing.Size(240, 264)
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Arial", 14.0!, System.Drawing.FontStyle.Regular)
        Me.Label17.Location = New System.Drawing.Point(8, 26)
        Me.Label17.Size = New System.Drawing.Size(228, 22)
        Me.Label17.Text = "Dalderix Software Co."
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label16.ForeColor = System.Drawing.Color.Red
        Me.Label16.Location = New System.Drawing.Point(8, 207)
        Me.Label16.Size = New System.Drawing.Size(224, 43)
        Me.Label16.Text = "Copyright (c) 2006 Dalderix Software All right reserved."
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label15.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label15.Location = New System.Drawing.Point(8, 155)
        Me.Label15.Size = New System.Drawing.Size(224, 52)
        Me.Label15.Text = "DalderixFTP Standard v.1.0.200611"
        '
        'PanelP2
        '
        Me.PanelP2.Controls.Add(Me.Label14)
        Me.PanelP2.Controls.Add(Me.Label17)
        Me.PanelP2.Controls.Add(Me.Label16)
        Me.PanelP2.Controls.Add(Me.Label15)
        Me.PanelP2.Location = New System.Drawing.Point(139, -8)
        Me.PanelP2.Size = New System.Drawing.Size(240, 268)
        Me.PanelP2.Visible = False
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label14.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label14.Location = New System.Drawing.Point(4, 66)
        Me.Label14.Size = New System.Drawing.Size(233, 22)
        Me.Label14.Text = "www.ftpvendor.example"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label6.Location = New System.Drawing.Point(0, 0)
        Me.Label6.Size = New System.Drawing.Size(240, 22)
        Me.Label6.Text = "ID"
        '
        'PanelP1
        '
        Me.PanelP1.Controls.Add(Me.Label6)
        Me.PanelP1.Controls.Add(Me.Label18)
        Me.PanelP1.Controls.Add(Me.Label5)
        Me.PanelP1.Controls.Add(Me.TextBox15)
        Me.PanelP1.Controls.Add(Me.TextBox5)
        Me.PanelP1.Controls.Add(Me.Label7)
        Me.PanelP1.Location = New System.Drawing.Point(-161, 5)
        Me.PanelP1.Size = New System.Drawing.Size(240, 268)
        Me.PanelP1.Visible = False
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label18.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label18.Location = New System.Drawing.Point(2, 232)
        Me.Label18.Size = New System.Drawing.Size(235, 22)
        '
        'TextBox5
        '
        Me.TextBox5.Enabled = False
        Me.TextBox5.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.TextBox5.Location = New System.Drawing.Point(0, 27)
        Me.TextBox5.Size = New System.Drawing.Size(238, 25)
        '
        'MenuItem9
        '
        Me.MenuItem9.Text = "Submit"
        '
        'MainMenu3
        '
        Me.MainMenu3.MenuItems.Add(Me.MenuItem7)
        Me.MainMenu3.MenuItems.Add(Me.MenuItem9)
        '
        'MenuItem7
        '
        Me.MenuItem7.Text = "Done"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem2)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "Done"
        '
        'MenuItem2
        '
        Me.MenuItem2.MenuItems.Add(Me.MenuItem18)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem19)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem4)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem6)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem21)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem15)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem53)
        Me.MenuItem2.Text = "Menu"
        '
        'MenuItem18
        '
        Me.MenuItem18.Text = "Download File"
        '
        'MenuItem19
        '
        Me.MenuItem19.Text = "-"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "Server"
        '
        'MenuItem6
        '
        Me.MenuItem6.Text = "-"
        '
        'MenuItem21
        '
        Me.MenuItem21.Text = "Upload File"
        '
        'MenuItem15
        '
        Me.MenuItem15.Text = "About"
        '
        'MenuItem53
        '
        Me.MenuItem53.MenuItems.Add(Me.MenuItem55)
        Me.MenuItem53.MenuItems.Add(Me.MenuItem56)
        Me.MenuItem53.MenuItems.Add(Me.MenuItem57)
        Me.MenuItem53.MenuItems.Add(Me.MenuItem58)
        Me.MenuItem53.MenuItems.Add(Me.MenuItem59)
        Me.MenuItem53.MenuItems.Add(Me.MenuItem60)
        Me.MenuItem53.MenuItems.Add(Me.MenuItem61)
        Me.MenuItem53.MenuItems.Add(Me.MenuItem62)
        Me.MenuItem53.MenuItems.Add(Me.MenuItem63)
        Me.MenuItem53.MenuItems.Add(Me.MenuItem17)
        Me.MenuItem53.Text = "Language"
        '
        'MenuItem55
        '
        Me.MenuItem55.Text = "English"
        '
        'MenuItem56
        '
        Me.MenuItem56.Text = "French"
        '
        'MenuItem57
        '
        Me.MenuItem57.Text = "German"
        '
        'MenuItem58
        '
        Me.MenuItem58.Text = "Italian"
        '
        'MenuItem59
        '
        Me.MenuItem59.Text = "Spanish"
        '
        'MenuItem60
        '
        Me.MenuItem60.Text = "Portuguese"
        '
        'MenuItem61
        '
        Me.MenuItem61.Text = "Japanese"
        '
        'MenuItem62
        '
        Me.MenuItem62.Text = "Chinese(Traditional)"
        '
        'MenuItem63
        '
        Me.MenuItem63.Text = "Chinese(Simplified)"
        '
        'MenuItem17
        '
        Me.MenuItem17.Text = "Language translation"
        '
        'TextBox3
        '
        Me.TextBox3.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.TextBox3.Location = New System.Drawing.Point(92, 110)
        Me.TextBox3.Size = New System.Drawing.Size(130, 25)
        Me.TextBox3.Text = "TextBox3"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label2.Location = New System.Drawing.Point(0, 58)
        Me.Label2.Size = New System.Drawing.Size(92, 20)
        Me.Label2.Text = "Port"
        '
        'TextBox2
        '
        Me.TextBox2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.TextBox2.Location = New System.Drawing.Point(92, 56)
        Me.TextBox2.Size = New System.Drawing.Size(68, 25)
        Me.TextBox2.Text = "TextBox2"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label1.Location = New System.Drawing.Point(0, 24)
        Me.Label1.Size = New System.Drawing.Size(92, 20)
        Me.Label1.Text = "IP address"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label3.Location = New System.Drawing.Point(0, 112)
        Me.Label3.Size = New System.Drawing.Size(92, 20)
        Me.Label3.Text = "User ID"
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(0, 196)
        Me.PictureBox1.Size = New System.Drawing.Size(240, 68)
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Button3.Location = New System.Drawing.Point(220, 146)
        Me.Button3.Size = New System.Drawing.Size(20, 22)
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Button2.Location = New System.Drawing.Point(220, 110)
        Me.Button2.Size = New System.Drawing.Size(20, 22)
        '
        'PictureBox2
        '
        Me.PictureBox2.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox2.Size = New System.Drawing.Size(448, 128)
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Button1.Location = New System.Drawing.Point(220, 22)
        Me.Button1.Size = New System.Drawing.Size(20, 22)
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label4.Location = New System.Drawing.Point(0, 148)
        Me.Label4.Size = New System.Drawing.Size(92, 20)
        Me.Label4.Text = "Password"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.Button3)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.ListView1)
        Me.Panel1.Controls.Add(Me.TextBox4)
        Me.Panel1.Controls.Add(Me.TextBox3)
        Me.Panel1.Controls.Add(Me.TextBox2)
        Me.Panel1.Controls.Add(Me.TextBox1)
        Me.Panel1.Location = New System.Drawing.Point(-23, 180)
        Me.Panel1.Size = New System.Drawing.Size(240, 268)
        '
        'ListView1
        '
        Me.ListView1.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular)
        Me.ListView1.Location = New System.Drawing.Point(0, 0)
        Me.ListView1.Size = New System.Drawing.Size(240, 264)
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'TextBox4
        '
        Me.TextBox4.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.TextBox4.Location = New System.Drawing.Point(92, 146)
        Me.TextBox4.Size = New System.Drawing.Size(130, 25)
        Me.TextBox4.Text = "TextBox4"
        '
        'TextBox1
        '
        Me.TextBox1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.TextBox1.Location = New System.Drawing.Point(92, 22)
        Me.TextBox1.Size = New System.Drawing.Size(130, 25)
        Me.TextBox1.Text = "TextBox1"
        '
        'MenuItem10
        '
        Me.MenuItem10.Text = "Done"
        '
        'MenuItem28
        '
        Me.MenuItem28.Text = "Submit"
        '
        'MainMenu2
        '
        Me.MainMenu2.MenuItems.Add(Me.MenuItem10)
        Me.MainMenu2.MenuItems.Add(Me.MenuItem28)
        '
        'MainMenu5
        '
        Me.MainMenu5.MenuItems.Add(Me.MenuItem16)
        '
        'MenuItem16
        '
        Me.MenuItem16.Text = "Done"
        '
        'MainMenu4
        '
        Me.MainMenu4.MenuItems.Add(Me.MenuItem20)
        Me.MainMenu4.MenuItems.Add(Me.MenuItem23)
        '
        'MenuItem20
        '
        Me.MenuItem20.Text = "Done"
        '
        'PictureBox3
        '
        Me.PictureBox3.Location = New System.Drawing.Point(0, 128)
        Me.PictureBox3.Size = New System.Drawing.Size(448, 128)
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.HScrollBar1)
        Me.Panel2.Controls.Add(Me.VScrollBar2)
        Me.Panel2.Controls.Add(Me.VScrollBar1)
        Me.Panel2.Controls.Add(Me.PictureBox2)
        Me.Panel2.Controls.Add(Me.PictureBox3)
        Me.Panel2.Location = New System.Drawing.Point(355, 3)
        Me.Panel2.Size = New System.Drawing.Size(240, 268)
        Me.Panel2.Visible = False
        '
        'MainMenu102
        '
        Me.MainMenu102.MenuItems.Add(Me.MenuItem106)
        Me.MainMenu102.MenuItems.Add(Me.MenuItem107)
        '
        'MenuItem106
        '
        Me.MenuItem106.Text = "Done"
        '
        'MenuItem107
        '
        Me.MenuItem107.Text = "Accept"
        '
        'MainMenu101
        '
        Me.MainMenu101.MenuItems.Add(Me.MenuItem101)
        Me.MainMenu101.MenuItems.Add(Me.MenuItem102)
        '
        'MenuItem101
        '
        Me.MenuItem101.Text = "Done"
        '
        'MenuItem102
        '
        Me.MenuItem102.MenuItems.Add(Me.MenuItem103)
        Me.MenuItem102.MenuItems.Add(Me.MenuItem14)
        Me.MenuItem102.MenuItems.Add(Me.MenuItem104)
        Me.MenuItem102.MenuItems.Add(Me.MenuItem22)
        Me.MenuItem102.MenuItems.Add(Me.MenuItem105)
        Me.MenuItem102.Text = "Menu"
        '
        'MenuItem103
        '
        Me.MenuItem103.Text = "Run Server"
        '
        'MenuItem14
        '
        Me.MenuItem14.Text = "-"
        '
        'MenuItem104
        '
        Me.MenuItem104.Text = "Stop Server"
        '
        'MenuItem22
        '
        Me.MenuItem22.Text = "-"
        '
        'MenuItem105
        '
        Me.MenuItem105.Text = "Home Directory"
        '
        'Panel101
        '
        Me.Panel101.Controls.Add(Me.Label105)
        Me.Panel101.Controls.Add(Me.Label104)
        Me.Panel101.Controls.Add(Me.Label103)
        Me.Panel101.Controls.Add(Me.Label102)
        Me.Panel101.Controls.Add(Me.Label101)
        Me.Panel101.Controls.Add(Me.Label106)
        Me.Panel101.Controls.Add(Me.TextBox102)
        Me.Panel101.Controls.Add(Me.CheckBox101)
        Me.Panel101.Controls.Add(Me.TextBox103)
        Me.Panel101.Controls.Add(Me.TextBox101)
        Me.Panel101.Controls.Add(Me.Button4)
        Me.Panel101.Controls.Add(Me.ListView101)
        Me.Panel101.Controls.Add(Me.ListBox101)
        Me.Panel101.Location = New System.Drawing.Point(280, 252)
        Me.Panel101.Size = New System.Drawing.Size(240, 276)
        Me.Panel101.Visible = False
        '
        'Label105
        '
        Me.Label105.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label105.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label105.Location = New System.Drawing.Point(0, 205)
        Me.Label105.Size = New System.Drawing.Size(240, 56)
        Me.Label105.Text = "Function: donwload Upload ChangeDirectory"
        '
        'Label104
        '
        Me.Label104.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label104.ForeColor = System.Drawing.Color.Red
        Me.Label104.Location = New System.Drawing.Point(0, 177)
        Me.Label104.Size = New System.Drawing.Size(240, 22)
        Me.Label104.Text = "Allow one connection only"
        '
        'Label103
        '
        Me.Label103.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.Label103.Location = New System.Drawing.Point(0, 93)
        Me.Label103.Size = New System.Drawing.Size(176, 18)
        Me.Label103.Text = "Home directory"
        '
        'Label102
        '
        Me.Label102.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.Label102.Location = New System.Drawing.Point(0, 26)
        Me.Label102.Size = New System.Drawing.Size(92, 20)
        Me.Label102.Text = "Port"
        '
        'Label101
        '
        Me.Label101.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label101.ForeColor = System.Drawing.Color.Red
        Me.Label101.Location = New System.Drawing.Point(0, 0)
        Me.Label101.Size = New System.Drawing.Size(240, 22)
        Me.Label101.Text = "Local IP address"
        '
        'Label106
        '
        Me.Label106.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.Label106.Location = New System.Drawing.Point(0, 48)
        Me.Label106.Size = New System.Drawing.Size(92, 20)
        Me.Label106.Text = "User Name"
        '
        'TextBox102
        '
        Me.TextBox102.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular)
        Me.TextBox102.Location = New System.Drawing.Point(0, 114)
        Me.TextBox102.Multiline = True
        Me.TextBox102.Size = New System.Drawing.Size(220, 60)
        Me.TextBox102.Text = "TextBox8"
        '
        'CheckBox101
        '
        Me.CheckBox101.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular)
        Me.CheckBox101.Location = New System.Drawing.Point(98, 70)
        Me.CheckBox101.Size = New System.Drawing.Size(127, 20)
        Me.CheckBox101.Text = "anonymous"
        '
        'TextBox103
        '
        Me.TextBox103.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.TextBox103.Location = New System.Drawing.Point(98, 46)
        Me.TextBox103.Size = New System.Drawing.Size(142, 21)
        Me.TextBox103.Text = "TextBox7"
        '
        'TextBox101
        '
        Me.TextBox101.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.TextBox101.Location = New System.Drawing.Point(98, 24)
        Me.TextBox101.Size = New System.Drawing.Size(142, 21)
        Me.TextBox101.Text = "TextBox7"
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Button4.Location = New System.Drawing.Point(218, 114)
        Me.Button4.Size = New System.Drawing.Size(22, 60)
        '
        'ListView101
        '
        Me.ListView101.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular)
        Me.ListView101.Location = New System.Drawing.Point(0, 0)
        Me.ListView101.Size = New System.Drawing.Size(240, 268)
        Me.ListView101.View = System.Windows.Forms.View.Details
        '
        'ListBox101
        '
        Me.ListBox101.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular)
        Me.ListBox101.Location = New System.Drawing.Point(0, 34)
        Me.ListBox101.Size = New System.Drawing.Size(240, 226)
        '
        'DalderixClient
        '
        Me.ClientSize = New System.Drawing.Size(800, 780)
        Me.Controls.Add(Me.Panel101)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.PanelP2)
        Me.Controls.Add(Me.PanelP1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.Menu = Me.MainMenu1
        Me.Text = "DalderixClient"

    End Sub

#End Region

End Class
