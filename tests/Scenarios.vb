''' <summary>
''' Runs one job of the program in this process, started as the program's own Main starts it, and
''' prints what the user sees: each dialog as it closes it, and the form's texts.
''' </summary>
Module Scenarios

    Private form As Form1

    Private Function Control(ByVal name As String) As Control
        Return form.Controls(name)
    End Function

    Private Sub Print(ByVal name As String, ByVal value As Object)
        Console.WriteLine(name & ": " & Convert.ToString(value))
    End Sub

    Private Function Field(ByVal owner As Object, ByVal name As String) As Object
        Return owner.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(owner)
    End Function

    ''' <summary>
    ''' Closes each dialog that opens over the form: prints a message box's caption and text, a
    ''' file dialog's filter, and closes it as its Cancel button would.
    ''' </summary>
    Private Sub CloseDialogs()
        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToList()
            If dialog.GetType().Name = "MessageBoxForm" Then
                Print("message", dialog.Text & " | " & CStr(Field(dialog, "msgbox_text")))
            Else
                Print("file dialog", CType(Field(dialog, "owner"), FileDialog).Filter)
            End If
            dialog.Close()
        Next
    End Sub

    ''' <summary>
    ''' Clears zaman1 to zaman8 of every source person, once Timer2 has loaded them and before
    ''' Timer1 handles the first: the fixture has no person without times, and nothing here writes .mdb.
    ''' </summary>
    Private Sub ClearTimes()
        For Each person As DataRow In CType(Field(form, "dsPers"), DataSet).Tables(0).Rows
            For n As Integer = 1 To 8
                person("zaman" & n) = DBNull.Value
            Next
        Next
    End Sub

    Private Sub PrintTexts()
        Dim tips As ToolTip = CType(Field(form, "_ToolTip1"), ToolTip)
        Print("texts", String.Join(" | ", form.Text, Control("Label1").Text, tips.GetToolTip(Control("Button3")), tips.GetToolTip(Control("Button1")), tips.GetToolTip(Control("Button2"))))
    End Sub

    Function Main(ByVal args() As String) As Integer
        form = New Form1()
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub() CloseDialogs()
        AddHandler form.FormClosing, Sub() Print("closing", Control("Label2").Text)
        AddHandler form.Shown, Sub()
                                   closer.Start()
                                   Dim language As ComboBox = CType(Control("ComboBox1"), ComboBox)
                                   Select Case args(0)
                                       Case "language"
                                           PrintTexts()
                                           For Each index As Integer In {0, 2, 1}
                                               language.SelectedIndex = index
                                               PrintTexts()
                                           Next
                                           form.Close()
                                       Case "transfer"
                                           Control("TextBox1").Text = If(args.Length > 1, args(1), "")
                                           If args.Length > 2 Then AddHandler CType(Field(form, "_Timer2"), Timer).Tick, Sub() ClearTimes()
                                           CType(Control("Button3"), Button).PerformClick()
                                           If args.Length = 1 Then
                                               Print("enabled", Control("Button1").Enabled & " " & Control("Button3").Enabled)
                                               form.Close()
                                           End If
                                       Case "browse"
                                           CType(Control("Button1"), Button).PerformClick()
                                           Print("file", Control("TextBox1").Text)
                                           form.Close()
                                       Case "exit"
                                           CType(Control("Button2"), Button).PerformClick()
                                   End Select
                               End Sub
        Application.Run(form)
        Print("closed", "")
        Return 0
    End Function

End Module
