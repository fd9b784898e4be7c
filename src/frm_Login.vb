Option Strict On
Option Explicit On
''' <summary>
''' Builds a request code from the product name plus the computer name, and accepts a key only if it
''' decodes back to that same pair with a date accepted by CheckDate.
''' </summary>
Public Class frm_Login

    ''' <summary>
    ''' Set True only when ConfirmNewUser accepts the key; callers read it after ShowDialog returns.
    ''' </summary>
    Public LoadOK As Boolean

    Private Sub frm_Login_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim SerialNo As String
        Dim i As Integer
        Dim CheckCode, CodeStr, Check2, Code(300) As String

        'Get its info manual
        SerialNo = LCase(Replace(My.Computer.Name, " ", ""))

        CodeStr = My.Application.Info.ProductName & LCase(SerialNo)
        Check2 = CStr(Len(CodeStr))
        ' The chain starts at "3101"; because Code(i) is replaced by a character code, each later
        ' entry is the sum of two adjacent character codes, e.g. "ab" gives "3101-3198-195"
        ' (97+3101, 98+97).
        Code(0) = 310 & "1"
        CheckCode = Code(0)

        For i = 1 To CInt(Check2)
            Code(i) = Mid(CodeStr, i, 1)
            Code(i) = CStr(Asc(Code(i)))
            CheckCode = CheckCode & "-" & (Val(Code(i)) + Val(Code(i - 1)))
        Next i

        txtUser_ID.Text = CheckCode

    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel.Click
        LoadOK = False
        Me.Close()
    End Sub


    Private Sub OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK.Click
        If ConfirmNewUser(Trim(txtPassword.Text)) = True Then
            LoadOK = True
            Me.Close()
        Else
            MsgBox("Invalid Password, try again!", MsgBoxStyle.OkOnly, "Login")
            txtPassword.Focus()
            txtPassword.SelectionStart = 0
            txtPassword.SelectionLength = Len(txtPassword.Text)

        End If

    End Sub

    ''' <summary>
    ''' A key is dash-separated numbers whose last segment encodes the expiry; the rest is unwound
    ''' by two passes of running differences into characters, and any parse error jumps to
    ''' ErrorHandler and returns False.
    ''' </summary>
    Function ConfirmNewUser(ByVal UserID As String) As Boolean
        On Error GoTo ErrorHandler
        Dim SerialNo As String
        Dim ProductName, NewUserString, NewUserStrValue() As String
        Dim UserIDLong As Long
        Dim i As Integer
        Dim CodeStr As String

        'Get its info manual
        SerialNo = LCase(Replace(My.Computer.Name, " ", ""))

        ProductName = My.Application.Info.ProductName & SerialNo

        UserID = Trim(UserID)
        NewUserStrValue = Split(UserID, "-")
        ' The last segment is scaled by 1e9 into a binary date, e.g. "0.5" becomes 500000000.
        UserIDLong = CLng(CDbl(NewUserStrValue(UBound(NewUserStrValue))) * CDbl("1000000000"))
        ' Drops the expiry segment so that only code segments remain.
        ReDim Preserve NewUserStrValue(UBound(NewUserStrValue) - 1)
        CodeStr = NewUserStrValue(0)
        NewUserString = ""
        For i = 1 To UBound(NewUserStrValue)
            ' Each output is the current segment minus the previous output, e.g. 10, 13, 20 gives
            ' "-3-17".
            NewUserString = NewUserString & "-" & CStr(Val(NewUserStrValue(i)) - CDbl(CodeStr))
            CodeStr = CStr(Val(NewUserStrValue(i)) - CDbl(CodeStr))
        Next
        NewUserString = Trim(NewUserString)
        ' Removes the leading dash left by the loop.
        NewUserString = Microsoft.VisualBasic.Right(NewUserString, Len(NewUserString) - 1)
        NewUserStrValue = Split(NewUserString, "-")
        CodeStr = NewUserStrValue(0)
        NewUserString = ""
        For i = 1 To UBound(NewUserStrValue)
            ' The second pass differences the same way and turns each result into a character with
            ' Chr.
            NewUserString = NewUserString & CStr(Chr(CInt(Val(NewUserStrValue(i)) - CDbl(CodeStr))))
            CodeStr = CStr(Val(NewUserStrValue(i)) - CDbl(CodeStr))
        Next
        'Check Username is valid
        If NewUserString = ProductName And My.Application.CheckDate(DateTime.FromBinary(UserIDLong), DateTime.FromBinary(Date.Today.ToBinary), DateTime.FromBinary(Date.Today.ToBinary), False) Then
            ' The whole key is stored, which makes frm_LicensePeriod take its registry path.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allazo\" & My.Application.Info.ProductName, "UserCode", UserID)
            Return True
        Else
            Return False
        End If
        Exit Function
ErrorHandler:
        Return False

    End Function

    ''' <summary>
    ''' Selects the whole request code so it can be copied in one step.
    ''' </summary>
    Private Sub UsernameTextBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUser_ID.Click
        txtUser_ID.SelectionStart = 0
        txtUser_ID.SelectionLength = Len(txtUser_ID.Text)
    End Sub
End Class
