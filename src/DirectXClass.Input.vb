' Turns left-button mouse drags and key presses into steps of the camera fields SpinX, SpinY,
' LeftRight, ZoomZ and UpDown, then redraws with Render. Each event moves a field by a fixed 0.025
' (1.25 for UpDown), whatever the distance moved, so the speed of a drag follows the rate of move
' events. Modifier keys choose what a drag changes, and the key handler maps the arrows, Z, X, Q,
' A, Add and Delete.
Partial Public Class DirectXClass
    Public Sub Meshes_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Static, so the previous positions persist between move events. Only the sign of each
        ' change is used, never its size.
        Static LastCursorX As Single
        Static LastCursorY As Single
        Static LastMouseX As Single
        Static LastMouseY As Single

        Dim Inr As Single = 0.025
        ' Rotation compares screen coordinates from Cursor.Position, while the modifier drags
        ' below compare e.X and e.Y within the control.
        If e.Button = Windows.Forms.MouseButtons.Left And sender.ModifierKeys = Keys.None Then
            If Cursor.Position.X > LastCursorX Then SpinX = SpinX - Inr   'Rotations
            If Cursor.Position.X < LastCursorX Then SpinX = SpinX + Inr
            If Cursor.Position.Y > LastCursorY Then SpinY = SpinY - Inr
            If Cursor.Position.Y < LastCursorY Then SpinY = SpinY + Inr
        End If
        ' Updated on every move, button or not, so a rotation drag starts from where the cursor
        ' last was.
        LastCursorX = Cursor.Position.X
        LastCursorY = Cursor.Position.Y

        On Error Resume Next

        ' LastMouseX and LastMouseY change only inside these modifier branches, so the first move
        ' of such a drag is compared with where the previous one ended.
        If e.Button = Windows.Forms.MouseButtons.Left And sender.ModifierKeys = Keys.Shift Then
            If LastMouseX > e.X Then LeftRight = LeftRight - Inr
            If LastMouseX < e.X Then LeftRight = LeftRight + Inr
            LastMouseY = e.Y
            LastMouseX = e.X
        End If
        If e.Button = Windows.Forms.MouseButtons.Left And sender.ModifierKeys = Keys.Control Then
            If LastMouseY > e.Y Then ZoomZ = ZoomZ + Inr
            If LastMouseY < e.Y Then ZoomZ = ZoomZ - Inr
            If LastMouseX > e.X Then LeftRight = LeftRight - Inr
            If LastMouseX < e.X Then LeftRight = LeftRight + Inr
            LastMouseY = e.Y
            LastMouseX = e.X
        End If
        If e.Button = Windows.Forms.MouseButtons.Left And sender.ModifierKeys = Keys.Shift + Keys.Control Then
            If LastMouseY > e.Y Then UpDown = UpDown + Inr * 50 'Up or Down
            If LastMouseY < e.Y Then UpDown = UpDown - Inr * 50
            If LastMouseX > e.X Then LeftRight = LeftRight - Inr
            If LastMouseX < e.X Then LeftRight = LeftRight + Inr
            LastMouseY = e.Y
            LastMouseX = e.X
        End If

        If e.Button = Windows.Forms.MouseButtons.Left And sender.ModifierKeys = Keys.Alt Then
            If LastMouseY > e.Y Then UpDown = UpDown + Inr * 50 'Up or Down
            If LastMouseY < e.Y Then UpDown = UpDown - Inr * 50
            LastMouseY = e.Y
            LastMouseX = e.X
        End If

        ' Redraws on every mouse move, including moves with no button pressed. BuildingQRA always
        ' renders every zone.
        Render(If(ProgramType = ProgramType_.BuildingQRA, "(all zones)", cmb_Zone.SelectedItem))

    End Sub
    Private Sub QRA_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim Inr As Single = 0.025

        ' Any other key changes nothing but still triggers the redraw below.
        Select Case e.KeyCode
            Case Keys.Left : SpinX = SpinX + Inr  'Rotations
            Case Keys.Right : SpinX = SpinX - Inr
            Case Keys.Up : SpinY = SpinY + Inr
            Case Keys.Down : SpinY = SpinY - Inr
            Case Keys.Z : LeftRight = LeftRight - Inr 'Z
            Case Keys.X : LeftRight = LeftRight + Inr 'X
            Case Keys.Q : UpDown = UpDown - Inr * 50 'Q
            Case Keys.A : UpDown = UpDown + Inr * 50 'A
            Case Keys.Add
                ' Shift reverses the zoom direction of both Add and Delete.
                If e.Modifiers = Windows.Forms.Keys.Shift Then
                    ZoomZ = ZoomZ - Inr 'Zoom
                Else
                    ZoomZ = ZoomZ + Inr 'Zoom
                End If
            Case Keys.Delete
                If e.Modifiers = Windows.Forms.Keys.Shift Then
                    ZoomZ = ZoomZ + Inr 'Zoom
                Else
                    ZoomZ = ZoomZ - Inr 'Zoom
                End If
        End Select

        If ProgramType = ProgramType_.BuildingQRA Then
            Render("(all zones)")
        Else
            Render(cmb_Zone.SelectedItem)
        End If

    End Sub
End Class
