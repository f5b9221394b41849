' Re-lays out the main window each time its size changes, working from one reading of Me.Width and
' Me.Height. It picks one of two font sizes and column positions for a row of labels, and clamps
' the window to at least 800 by 600. It then switches the reader-settings row between three width
' bands, stretches the containers, and places buttons at fixed offsets from the right edge. Last,
' it chooses one of two vertical arrangements for the group boxes. The handler keeps no state
' between calls, so every run rebuilds the whole layout from the current size.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The sender and e arguments are not read; Me.Width and Me.Height are the form's outer size,
    ''' borders included.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Both sizes are copied once before anything changes; the clamps further down overwrite
        ' these copies, so every later offset uses the clamped value.
        Dim I_Width = Me.Width, J_Height = Me.Height '視窗大小
        ' This 1050 cut-off is separate from the 800 and 1100 bands below. A width of 1075
        ' therefore gets the large fonts but the middle-band settings row.
        If I_Width < 1050 Then
            ' Labels 8 to 13 and 29 are set regular and labels 14 to 19 and 28 bold in both
            ' branches. In this narrow branch Label29 gets 12.25 points while the others get
            ' 12.75.
            Label8.Font = New System.Drawing.Font("PMingLiU", 12.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label9.Font = New System.Drawing.Font("PMingLiU", 12.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label10.Font = New System.Drawing.Font("PMingLiU", 12.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label11.Font = New System.Drawing.Font("PMingLiU", 12.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label12.Font = New System.Drawing.Font("PMingLiU", 12.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label13.Font = New System.Drawing.Font("PMingLiU", 12.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label14.Font = New System.Drawing.Font("PMingLiU", 12.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label15.Font = New System.Drawing.Font("PMingLiU", 12.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label16.Font = New System.Drawing.Font("PMingLiU", 12.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label17.Font = New System.Drawing.Font("PMingLiU", 12.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label18.Font = New System.Drawing.Font("PMingLiU", 12.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label19.Font = New System.Drawing.Font("PMingLiU", 12.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label28.Font = New System.Drawing.Font("PMingLiU", 12.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label29.Font = New System.Drawing.Font("PMingLiU", 12.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            ' Narrow layout: the regular labels step 94 pixels apart from X 16 to 580. Each bold
            ' label sits 56 pixels to the right of its regular partner (72 = 16 + 56), except
            ' Label28 at 642 = 580 + 62. All share Y 42.
            Label8.Location = New Point(16, 42)
            Label9.Location = New Point(110, 42)
            Label10.Location = New Point(204, 42)
            Label11.Location = New Point(298, 42)
            Label12.Location = New Point(392, 42)
            Label13.Location = New Point(486, 42)
            Label29.Location = New Point(580, 42)
            Label14.Location = New Point(72, 42)
            Label15.Location = New Point(166, 42)
            Label16.Location = New Point(260, 42)
            Label17.Location = New Point(354, 42)
            Label18.Location = New Point(448, 42)
            Label19.Location = New Point(542, 42)
            Label28.Location = New Point(642, 42)
        Else
            Label8.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label9.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label10.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label11.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label12.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label13.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label29.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label14.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label15.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label16.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label17.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label18.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label19.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            Label28.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
            ' Wide layout: positions are fixed and do not grow with the window. Regular labels are
            ' spaced about 140 to 149 pixels apart, and each bold label sits 87 pixels to the
            ' right of its partner (103 = 16 + 87).
            Label8.Location = New Point(16, 42)
            Label9.Location = New Point(160, 42)
            Label10.Location = New Point(301, 42)
            Label11.Location = New Point(448, 42)
            Label12.Location = New Point(597, 42)
            Label13.Location = New Point(737, 42)
            Label29.Location = New Point(877, 42)
            Label14.Location = New Point(103, 42)
            Label15.Location = New Point(247, 42)
            Label16.Location = New Point(388, 42)
            Label17.Location = New Point(535, 42)
            Label18.Location = New Point(684, 42)
            Label19.Location = New Point(824, 42)
            Label28.Location = New Point(964, 42)
        End If
        ' The settings row has three bands: below 800 (clamped), 1100 and up (absolute positions),
        ' and between them (positions measured from the right edge).
        If I_Width < 800 Then '小於800
            ' Setting Me.Width can raise Resize again. The local copy is also set to 800 so the
            ' rest of this run works at 800. For example, a drag to 700 puts Label20 at 220,
            ' TextBox2 at 340 with width 212, and Button5 at 560.
            Me.Width = 800
            I_Width = 800
            Label2.Text = "讀卡機COM Port："
            ComboBox2.Location = New Point(156, ComboBox2.Location.Y)
            ComboBox2.Width = 80
            Label20.Text = "Reader.dll："
            Label20.Location = New Point(I_Width - 580, Label20.Location.Y)
            TextBox2.Location = New Point(I_Width - 460, TextBox2.Location.Y)
            TextBox2.Width = I_Width - 588
            Button5.Location = New Point(I_Width - 240, Button5.Location.Y)
        ElseIf I_Width >= 1100 Then
            Label2.Text = "讀卡機連接COM Port："
            ComboBox2.Location = New Point(231, ComboBox2.Location.Y)
            ComboBox2.Width = 96
            Label20.Text = "Reader.dll 路徑："
            Label20.Location = New Point(388, Label20.Location.Y)
            TextBox2.Location = New Point(554, TextBox2.Location.Y)
            TextBox2.Width = 331
            Button5.Location = New Point(891, 38)
        Else
            Label2.Text = "讀卡機COM Port："
            ComboBox2.Location = New Point(176, ComboBox2.Location.Y)
            ComboBox2.Width = 96
            Label20.Text = "Reader.dll："
            Label20.Location = New Point(I_Width - 580, Label20.Location.Y)
            TextBox2.Location = New Point(I_Width - 468, TextBox2.Location.Y)
            TextBox2.Width = 220
            Button5.Location = New Point(I_Width - 240, Button5.Location.Y)
        End If
        ' Containers track the width: the tab control is 34 pixels narrower than the form and the
        ' inner boxes and grid 54 narrower, so at 800 they are 766 and 746.
        TabControl1.Width = I_Width - 34
        GroupBox1.Width = I_Width - 54
        DataMain.Width = I_Width - 54
        GroupBox2.Width = I_Width - 54
        GroupBox3.Width = I_Width - 54
        GroupBox4.Width = I_Width - 54
        GroupBox5.Width = I_Width - 54
        ' Buttons keep a fixed distance from the right edge. At width 800, Button6, Button7,
        ' Button3, Button8 and Button18 all sit at X 628.
        Button6.Location = New Point(I_Width - 172, Button6.Location.Y)
        TextBox4.Width = I_Width - 420
        Button9.Location = New Point(I_Width - 240, Button9.Location.Y)
        Button7.Location = New Point(I_Width - 172, Button7.Location.Y)
        Button3.Location = New Point(I_Width - 172, Button3.Location.Y)
        Button8.Location = New Point(I_Width - 172, Button8.Location.Y)
        Button18.Location = New Point(I_Width - 172, Button18.Location.Y)
        ' The text boxes widen and narrow with the window. At 800, TextBox3 is 527 wide and the
        ' four transfer fields are 300 wide.
        TextBox3.Width = I_Width - 273
        SendA_File_TextBox.Width = I_Width - 500
        DWDirTextBox.Width = I_Width - 500
        UpNameTextBox.Width = I_Width - 500
        JobIDTextBox.Width = I_Width - 500
        Button12.Location = New Point(I_Width - 291, Button12.Location.Y)
        Button13.Location = New Point(I_Width - 291, Button13.Location.Y)
        SendAButton.Location = New Point(I_Width - 220, SendAButton.Location.Y)
        DownloadButton.Location = New Point(I_Width - 220, DownloadButton.Location.Y)
        GetButton.Location = New Point(I_Width - 220, GetButton.Location.Y)
        ' The five buttons of the bottom row are spaced 129 pixels apart, the leftmost 662 from
        ' the right edge. At the minimum width 800, Button1 lands at 138 and Button4 at 654.
        Button1.Location = New Point(I_Width - 662, Button1.Location.Y)
        Button2.Location = New Point(I_Width - 533, Button2.Location.Y)
        StartServiceButton.Location = New Point(I_Width - 404, StartServiceButton.Location.Y)
        StopServiceButton.Location = New Point(I_Width - 275, StopServiceButton.Location.Y)
        Button4.Location = New Point(I_Width - 146, Button4.Location.Y)
        Label31.Location = New Point(I_Width - 180, 14)
        Label32.Location = New Point(I_Width - 180, 35)

        ' The height clamp follows the width clamp: the local copy is reset so later sizes use
        ' 600.
        If J_Height < 600 Then
            Me.Height = 600
            J_Height = 600
        End If
        ' The tab control and grid follow the height. At the 600 minimum the grid is 276 tall and
        ' the tab control 472.
        TabControl1.Height = J_Height - 128
        DataMain.Height = J_Height - 324
        ' Only Y values and heights change in this section. X values are read back from the
        ' Location the width section just set, so the width section has to run first or those X
        ' values would be stale.
        If J_Height >= 700 Then
            ' Taller layout with larger boxes and wider gaps. GroupBox2 to GroupBox5 end at Y 180,
            ' 279, 439 and 527.
            GroupBox2.Height = 129
            GroupBox3.Height = 93
            GroupBox4.Height = 145
            GroupBox5.Height = 82
            GroupBox2.Location = New Point(GroupBox2.Location.X, 51)
            ' GroupBox3 to GroupBox5 take their X from GroupBox2, which keeps the boxes lined up
            ' in one column.
            GroupBox3.Location = New Point(GroupBox2.Location.X, 186)
            GroupBox4.Location = New Point(GroupBox2.Location.X, 294)
            GroupBox5.Location = New Point(GroupBox2.Location.X, 445)
            Label2.Location = New Point(Label2.Location.X, 38)
            ComboBox2.Location = New Point(ComboBox2.Location.X, 33)
            Label20.Location = New Point(Label20.Location.X, 38)
            TextBox2.Location = New Point(TextBox2.Location.X, 35)
            Button5.Location = New Point(Button5.Location.X, 38)
            Button6.Location = New Point(Button6.Location.X, 26)
            Button6.Height = 45
            ' Label3 takes its X from Label2 rather than from its own position, so the two labels
            ' stay left-aligned.
            Label3.Location = New Point(Label2.Location.X, 88)
            TextBox4.Location = New Point(TextBox4.Location.X, 85)
            Button9.Location = New Point(Button9.Location.X, 88)
            Button7.Location = New Point(Button7.Location.X, 77)
            Button7.Height = 41
            Label7.Location = New Point(Label7.Location.X, 39)
            RadioButton5.Location = New Point(RadioButton5.Location.X, 98)
            RadioButton6.Location = New Point(RadioButton6.Location.X, 98)
            ComboBox1.Location = New Point(ComboBox1.Location.X, 98)
            Label6.Location = New Point(Label6.Location.X, 102)
            CheckBox1.Location = New Point(CheckBox1.Location.X, 99)
            Button8.Location = New Point(Button8.Location.X, 96)
            Button18.Location = New Point(Button18.Location.X, 39)
        Else
            ' Compact layout for heights from 600 to 699. GroupBox2 to GroupBox5 end at Y 142,
            ' 218, 320 and 412, leaving more room for the stretched grid.
            GroupBox2.Height = 100
            GroupBox3.Height = 72
            GroupBox4.Height = 100
            GroupBox5.Height = 82
            GroupBox2.Location = New Point(GroupBox2.Location.X, 42)
            GroupBox3.Location = New Point(GroupBox2.Location.X, 146)
            GroupBox4.Location = New Point(GroupBox2.Location.X, 220)
            GroupBox5.Location = New Point(GroupBox2.Location.X, 330)
            Label2.Location = New Point(Label2.Location.X, 26)
            ComboBox2.Location = New Point(ComboBox2.Location.X, 21)
            Label20.Location = New Point(Label20.Location.X, 26)
            TextBox2.Location = New Point(TextBox2.Location.X, 23)
            Button5.Location = New Point(Button5.Location.X, 28)
            Button6.Location = New Point(Button6.Location.X, 16)
            Button6.Height = 36
            Label3.Location = New Point(Label2.Location.X, 66)
            TextBox4.Location = New Point(TextBox4.Location.X, 63)
            Button9.Location = New Point(Button9.Location.X, 66)
            Button7.Location = New Point(Button7.Location.X, 57)
            Button7.Height = 36
            Label7.Location = New Point(Label7.Location.X, 25)
            RadioButton5.Location = New Point(RadioButton5.Location.X, 52)
            RadioButton6.Location = New Point(RadioButton6.Location.X, 52)
            ComboBox1.Location = New Point(ComboBox1.Location.X, 52)
            Label6.Location = New Point(Label6.Location.X, 56)
            CheckBox1.Location = New Point(CheckBox1.Location.X, 53)
            Button8.Location = New Point(Button8.Location.X, 60)
            Button18.Location = New Point(Button18.Location.X, 20)
        End If
        ' The bottom button row sits 97 pixels above the form's outer bottom; the X values set in
        ' the width section are kept.
        Button1.Location = New Point(Button1.Location.X, J_Height - 97)
        Button2.Location = New Point(Button2.Location.X, J_Height - 97)
        StartServiceButton.Location = New Point(StartServiceButton.Location.X, J_Height - 97)
        StopServiceButton.Location = New Point(StopServiceButton.Location.X, J_Height - 97)
        Button4.Location = New Point(Button4.Location.X, J_Height - 97)
    End Sub
End Class
