Imports Microsoft.Win32
Imports System.Windows.Forms

''' <summary>
''' The licence gate and its dialogs. No key is made: the tests begin behind the check.
''' </summary>
<Collection("Forms")>
Public Class LicenceTests
    Implements IDisposable

    Private Const KeyPath As String = "Software\Allazo\TTAM"

    ''' <summary>
    ''' The constructor and Dispose both delete the whole licence key, with False meaning no error
    ''' when it is absent, so each test starts and ends with nothing stored.
    ''' </summary>
    Public Sub New()
        Registry.CurrentUser.DeleteSubKeyTree(KeyPath, False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKeyTree(KeyPath, False)
    End Sub

    Private Shared Function Stored(ByVal Name As String) As Object
        ' This gives Nothing both when the key is missing and when the value is missing.
        Return Registry.GetValue("HKEY_CURRENT_USER\" & KeyPath, Name, Nothing)
    End Function

    <Fact>
    Public Sub Activation_RefusesWrongAndEmptyKeys_AndStoresNothing()
        Dim Login As New frm_Login
        Assert.False(Login.ConfirmNewUser("3101-200-300-400-0.5"))
        Assert.False(Login.ConfirmNewUser(""))
        Assert.Null(Stored("UserCode"))
        Assert.Null(Stored("1"))
    End Sub

    <Fact>
    Public Sub LicensePeriod_ShowsDaysLeftOfStoredExpiry()
        Registry.SetValue("HKEY_CURRENT_USER\" & KeyPath, "UserCode", "stored")
        ' The expiry is stored as Date.ToBinary in a QWord value named "1"; thirty days ahead
        ' shows as "30 Days".
        Registry.SetValue("HKEY_CURRENT_USER\" & KeyPath, "1", Date.Today.AddDays(30).ToBinary, RegistryValueKind.QWord)
        Using Period As New frm_LicensePeriod
            Period.Show()
            Assert.Equal("30 Days", Period.txt_LicenseDays.Text)
        End Using
    End Sub

    <Theory>
    <InlineData(Nothing)>
    <InlineData("3101-200-300-400-0.5")>
    Public Sub StartGate_DoesNotGoOnWithoutConfirmedKey(ByVal StoredKey As String)
        If StoredKey IsNot Nothing Then Registry.SetValue("HKEY_CURRENT_USER\" & KeyPath, "UserCode", StoredKey)
        Dim Shown As Boolean
        ' The login dialog blocks LicenceConfirmed, so this timer, ticking on the same UI thread
        ' while the dialog runs, closes every open frm_Login after 200 ms and notes that one was
        ' shown.
        Dim Closer As New Timer With {.Interval = 200}
        AddHandler Closer.Tick, Sub()
                                    For Each aForm In Application.OpenForms.OfType(Of frm_Login).ToList
                                        Shown = True
                                        aForm.Close()
                                    Next
                                End Sub
        Closer.Start()
        ' LicenceConfirmed returns False both with no stored key and with an unconfirmed one.
        Assert.False(New Global.TTAM.My.MyApplication().LicenceConfirmed())
        Closer.Stop()
        Assert.True(Shown)
    End Sub

End Class
