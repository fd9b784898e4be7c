' Designer-generated declarations for an options dialog: the controls it shows, a few public
' fields, and a Dispose override that frees the designer's component container. Partial lets this
' declaration merge with other declarations of frm_Options, so all of them build one class.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frm_Options
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control is Friend WithEvents, so any Handles clause for it stays attached when the
    ''' field is reassigned, and code elsewhere in the assembly can reach the control directly.
    ''' </summary>
    Friend WithEvents txt_MaxRaditionFlux As System.Windows.Forms.TextBox
    Friend WithEvents Label74 As System.Windows.Forms.Label
    Friend WithEvents cklLst_Outputs As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label75 As System.Windows.Forms.Label
    Friend WithEvents txtOutputTimeStep As System.Windows.Forms.TextBox
    Friend WithEvents txt_OutputInterval As System.Windows.Forms.TextBox
    Friend WithEvents Label76 As System.Windows.Forms.Label
    Friend WithEvents chk_ShowTime As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HorizontalEntrainment As System.Windows.Forms.CheckBox
    Friend WithEvents chk_RenderBox As System.Windows.Forms.CheckBox
    Friend WithEvents chkReuseWaypoints As System.Windows.Forms.CheckBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txt_MaxPopulation As System.Windows.Forms.TextBox
    Friend WithEvents Label77 As System.Windows.Forms.Label
    Friend WithEvents txt_QueuingSpeed As System.Windows.Forms.TextBox
    Friend WithEvents Label78 As System.Windows.Forms.Label
    Friend WithEvents chkAllocateNewExit As System.Windows.Forms.CheckBox
    Friend WithEvents chk_SaveResults As System.Windows.Forms.CheckBox
    Friend WithEvents chk_ExitData As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Hydraulic As System.Windows.Forms.CheckBox
    Friend WithEvents chk_SnapToGrid As System.Windows.Forms.CheckBox
    Friend WithEvents txt_UpdateWaypoint As System.Windows.Forms.TextBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents chk_ReuseWaypointsFromPreviousRuns As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Comparative As System.Windows.Forms.CheckBox
    Friend WithEvents cmb_Units As System.Windows.Forms.ComboBox
    Friend WithEvents Label65 As System.Windows.Forms.Label
    Friend WithEvents cmd_PhasedEgress As System.Windows.Forms.Button
    Friend WithEvents chk_modifyMovingSlow As System.Windows.Forms.CheckBox
    Friend WithEvents Chk_IgnoreOverlapToOtherExits As System.Windows.Forms.CheckBox
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents txt_Iteration As System.Windows.Forms.TextBox
    Friend WithEvents Label80 As System.Windows.Forms.Label
    Friend WithEvents cmd_WalkingSpeed As System.Windows.Forms.Button
    Friend WithEvents chk_DrawFileName As System.Windows.Forms.CheckBox
    Friend WithEvents chk_ShowNPPFlows As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HideZones As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Class-level Dim makes this Private; typed as Object, any member call through it is late
    ''' bound, which compiles only with Option Strict Off and is checked at run time.
    ''' </summary>
    Dim MainForm As Object
    ''' <summary>
    ''' Public, so code outside the form can assign or read the options object directly.
    ''' </summary>
    Public Options As TTAMdataCls_00.cls_Options

    ''' <summary>
    ''' Public Boolean field, False until something sets it.
    ''' </summary>
    Public Restore As Boolean

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False the call comes from finalization, where managed members must not
        ' be touched, and the Nothing check skips the call when the container was never created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs in every case so the base Form still releases its own resources.
        MyBase.Dispose(disposing)
    End Sub
End Class
