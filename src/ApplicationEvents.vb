Namespace My

    ''' <summary>
    ''' The start of the program: frmMain is the main form, and the Startup handler is the licence
    ''' gate that lets the program go on only with a confirmed key.
    ''' </summary>
    Partial Friend Class MyApplication

        Public Type As mod_variables.AppType = mod_variables.AppType.TTAM
        Public FileName As String = ""
        Public Movie As Object
        Public MovieRunning As Boolean

        Public ReadOnly Property frmMain() As frmMain
            Get
                Return CType(Me.MainForm, frmMain)
            End Get
        End Property

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = New frmMain
        End Sub

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            If e.CommandLine.Count > 0 Then
                Select Case LCase(e.CommandLine(0))
                    Case "buildingqra" : Type = mod_variables.AppType.BuildingQRA
                    Case "tsea" : Type = mod_variables.AppType.TSEA
                    Case "tsam" : Type = mod_variables.AppType.TSAM
                End Select
            End If
            e.Cancel = Not LicenceConfirmed()
        End Sub

        ''' <summary>
        ''' True when the key stored under UserCode confirms; otherwise frm_Login asks for one.
        ''' </summary>
        Friend Function LicenceConfirmed() As Boolean
            Dim Login As New frm_Login
            Dim UserCode As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Allazo\" & My.Application.Info.ProductName, "UserCode", "")
            If UserCode <> "" AndAlso Login.ConfirmNewUser(UserCode) Then Return True
            Login.ShowDialog()
            Return Login.LoadOK
        End Function

        ''' <summary>
        ''' The expiry check: True while ExpiryDate is not past Today and the clock is not behind the
        ''' last run, and then the expiry is stored under value "1", where frm_LicensePeriod reads it.
        ''' </summary>
        Public Function CheckDate(ByVal ExpiryDate As DateTime, ByVal Today As DateTime, ByVal LastRun As DateTime, ByVal ShowMessage As Boolean) As Boolean
            If ExpiryDate < Today OrElse Today < LastRun Then
                If ShowMessage Then MsgBox("The licence has expired.", MsgBoxStyle.Exclamation)
                Return False
            End If
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allazo\" & My.Application.Info.ProductName, "1", ExpiryDate.ToBinary)
            Return True
        End Function

    End Class

End Namespace
