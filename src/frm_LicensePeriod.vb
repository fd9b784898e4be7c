''' <summary>
''' Shows the whole days left before the license expires, taken from a stored binary date minus
''' today. The date comes from the current user's registry key when a UserCode value is present, or
''' otherwise from a file in the all-users application data folder. Renew shows frm_Login modally
''' and then reruns the load handler, so a key accepted there is reflected at once.
''' </summary>
Public Class frm_LicensePeriod

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frm_LicensePeriod_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ExpiryDate As Long
        Dim ExpiryTime As DateTime
        Dim UserID As String
        Dim ApplicationData As String
        Dim FileExist As Boolean
        Dim LicFile As System.IO.StreamReader

        'User ID in Vista /w7 is '1' else UserID in illegal character
        Try
            UserID = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Allazo\" & My.Application.Info.ProductName, "UserCode", "False")
            ' Comparing a String to Nothing in VB is also true for an empty string, so an empty
            ' UserCode falls back to disk as well.
            If UserID = Nothing Then GoTo ReadFromDisk
            If UserID = "False" Then GoTo ReadFromDisk
            ' Value "1" holds the expiry as a Date.ToBinary long; a missing value reads as 0,
            ' which FromBinary turns into DateTime.MinValue and a large negative day count.
            ExpiryDate = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Allazo\" & My.Application.Info.ProductName, "1", 0)
        Catch ex As Exception
            GoTo ReadFromDisk
        End Try
        ExpiryTime = DateTime.FromBinary(ExpiryDate)
        ' The divisor is ticks per day (10,000 ticks per ms × 1000 × 86,400 = 864,000,000,000);
        ' Int floors, so 10.5 days shows "10 Days" and -0.5 shows "-1 Days".
        txt_LicenseDays.Text = Int((ExpiryTime.Ticks - DateTime.Today.Ticks) / (1000L * 10000 * 60 * 60 * 24)) & " Days"
        txt_LicenseDays.SelectionStart = 0
        Exit Sub
ReadFromDisk:
        'Get its info from disk
        ApplicationData = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\S258456" & My.Application.Info.ProductName
        FileExist = My.Computer.FileSystem.FileExists(ApplicationData)
        If FileExist = True Then
            ' Only the first line is read, and it is converted to Long implicitly; if the file is
            ' absent, the textbox keeps whatever it already held.
            LicFile = New System.IO.StreamReader(ApplicationData) : ExpiryDate = LicFile.ReadLine : LicFile.Close()
            ExpiryTime = DateTime.FromBinary(ExpiryDate)

            txt_LicenseDays.Text = Int((ExpiryTime.Ticks - DateTime.Today.Ticks) / (1000L * 10000 * 60 * 60 * 24)) & " Days"
            txt_LicenseDays.SelectionStart = 0
        End If

    End Sub

    Private Sub cmd_Renew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Renew.Click
        Dim frmLogin As New frm_Login
        frmLogin.ShowDialog()
        frmLogin = Nothing
        ' Re-reads storage so the count reflects a UserCode that frm_Login may have just written.
        Me.frm_LicensePeriod_Load(sender, e)
    End Sub
End Class
