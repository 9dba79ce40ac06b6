''' <summary>
''' Helpers that act directly on main_form's controls: they lock or unlock input buttons, lists and
''' options around encoding work, empty the form's eleven list boxes and two labels, kill a process,
''' and drive ProgressBar1. encLimit is paired with encAntiLimit and ddLimit with ddAntiLimit, so
''' state locked by one is restored by the other. The progress bar must be sized with setpb before
''' dosteppb advances it.
''' </summary>
Module sub_module
    Sub ddLimit()
        With main_form
            .Button1.Enabled = False    '예약자동인코딩
            .Button3.Enabled = False    '임의자동인코딩
            .Button4.Enabled = False    '임의인코딩
        End With
    End Sub

    Sub ddAntiLimit()
        With main_form
            .Button1.Enabled = True  '예약자동인코딩
            .Button3.Enabled = True   '임의자동인코딩
            .Button4.Enabled = True   '임의인코딩
        End With
    End Sub

    Sub encLimit()  '인코딩 실행중 제한
        With main_form
            .TextBox1.Enabled = False '추가폴더
            .Button1.Enabled = False  '폴더추가
            .Button2.Enabled = False  '폴더제거
            .Button3.Enabled = False  '인코딩
            .Button4.Enabled = False  '스탑
            .TextBox2.Enabled = False  '인코딩
            .ListBox1.AllowDrop = False   '드랍제한
            .ListBox1.Enabled = False
            .ComboBox1.Enabled = False    '옵션
        End With
    End Sub

    Sub encAntiLimit() '인코딩 실행중 제한 해제
        With main_form
            .ListBox1.Enabled = True       '리스트박스1
            .TextBox1.Enabled = True       '텍스트박스1
            .Button1.Enabled = True
            .Button3.Enabled = True
            .ListBox1.AllowDrop = True
            .Button2.Enabled = True           '버튼2
            .Button4.Enabled = True
            .TextBox2.Enabled = True
            .ComboBox1.Enabled = True
            ' Button5 is touched only here; encLimit leaves it unchanged.
            .Button5.Enabled = False  '스탑
        End With
    End Sub

    Sub killprocess(ByVal wp() As Process)
        ' Only element 0 is killed; an empty array or a Nothing first element raises an exception
        ' that the empty Catch swallows.
        If Not wp Is Nothing Then
            Try
                wp(0).Kill()
            Catch ex As Exception
            End Try
        End If
    End Sub

    Sub listallclear()
        With main_form
            .ListBox1.Items.Clear()
            .ListBox2.Items.Clear()
            .ListBox3.Items.Clear()
            .ListBox4.Items.Clear()
            .ListBox5.Items.Clear()
            .ListBox6.Items.Clear()
            .ListBox7.Items.Clear()
            .ListBox8.Items.Clear()
            .ListBox9.Items.Clear()
            .ListBox10.Items.Clear()
            .ListBox11.Items.Clear()
            ' Only ListBox1 is repainted immediately.
            .ListBox1.Refresh()
        End With
    End Sub

    Sub labelallclear()
        With main_form
            .Label1.Text = ""
            .Label2.Text = ""
        End With
    End Sub

    Sub initpb()
        With main_form
            .ProgressBar1.Minimum = CNT_MIN
            ' Minimum and Maximum both equal CNT_MIN, so the bar has zero range and shows empty.
            .ProgressBar1.Maximum = CNT_MIN
            .ProgressBar1.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Arguments come max first, then min; for example setpb(10, 0, 1) followed by ten dosteppb
    ''' calls fills the bar.
    ''' </summary>
    Sub setpb(ByVal max As Integer, ByVal min As Integer, ByVal stepcnt As Integer)
        With main_form
            .ProgressBar1.Minimum = min
            .ProgressBar1.Maximum = max
            .ProgressBar1.Step = stepcnt
            .ProgressBar1.Refresh()
        End With
    End Sub

    Sub dosteppb()
        With main_form
            .ProgressBar1.PerformStep()
            ' Pumps pending messages so the bar repaints while a long loop runs on the UI thread.
            Application.DoEvents()
        End With
    End Sub
End Module
