Imports Strings

''' <summary>
''' Title bar handlers of one themed form: dragging moves the window and saves its position in
''' the file ShowThemedForm reads; Paint draws the one-pixel border.
''' </summary>
Public Class FormState
    ''' <summary>
    ''' Sending this message with HTCAPTION makes Windows treat the press as a press on a real
    ''' caption, so the system's own move loop drags the borderless window.
    ''' </summary>
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    Private Const HTCAPTION As Integer = 2
    Public TargetForm As Form

    Public Sub TitlePanel_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        DragWindow(sender)
    End Sub

    Public Sub TitleLabel_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        DragWindow(sender)
    End Sub

    Public Sub TitleBar_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        DragWindow(sender)
    End Sub

    Private Sub DragWindow(ByVal source As Control)
        ' Capture is released first because the system move loop does not take over while the
        ' control still holds the mouse.
        source.Capture = False
        ' SendMessage returns only after the drag ends, so the position saved next is where the
        ' window was dropped.
        FormTheme.SendMessage(TargetForm.Handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)
        ' The file is named after the form and holds Left and Top joined by a separator. It is
        ' rewritten after every press, even one that moved nothing.
        IO.File.WriteAllText(FormTheme.Paths.WindowStateFolder & StringTable.Text437() & TargetForm.Name & StringTable.Text31(), TargetForm.Left & StringTable.Text438() & TargetForm.Top, System.Text.Encoding.ASCII)
    End Sub

    Public Sub Form_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        Using borderPen As New Pen(FormTheme.Colors.BorderColor)
            ' A one-pixel pen covers width plus one pixels, so on a 300-pixel-wide form the
            ' outline runs from x 0 to 299, the last visible column.
            e.Graphics.DrawRectangle(borderPen, 0, 0, TargetForm.Width - 1, TargetForm.Height - 1)
        End Using
    End Sub
End Class

''' <summary>
''' The window buttons of one themed form. Each handler object keeps its button and the form it
''' acts on.
''' </summary>
Public Class ButtonContext
    Public TargetForm As Form

    Public MustInherit Class ButtonHandlers
        Public Context As ButtonContext
        Public Button As PictureBox

        Public Sub Button_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
            Button.BackColor = FormTheme.Colors.HighlightBack
        End Sub

        Public Sub Button_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
            Button.BackColor = Color.Transparent
        End Sub

        Public MustOverride Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Class

    Public Class CloseButtonHandlers
        Inherits ButtonHandlers

        Public Overrides Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)
            Context.TargetForm.Close()
        End Sub

        Public Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            ' Keys pressed while a child control has focus reach the form's KeyDown only when
            ' KeyPreview is set.
            If e.KeyCode = Keys.Escape Then Context.TargetForm.Close()
        End Sub
    End Class

    Public Class MinimizeButtonHandlers
        Inherits ButtonHandlers

        Public Overrides Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)
            Context.TargetForm.WindowState = FormWindowState.Minimized
        End Sub
    End Class
End Class
