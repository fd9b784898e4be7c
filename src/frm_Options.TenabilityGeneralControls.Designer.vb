Partial Class frm_Options
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"


    Friend WithEvents tab_Tenability As System.Windows.Forms.TabPage
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents txt_K_Incap As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents txt_TenMajor As System.Windows.Forms.TextBox
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents txt_TenMinor As System.Windows.Forms.TextBox
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents txt_TenFatal As System.Windows.Forms.TextBox
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents txt_RndSeed As System.Windows.Forms.TextBox
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents txt_RandomMovement As System.Windows.Forms.TextBox
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents txt_Continue As System.Windows.Forms.TextBox
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents txt_TurnBack As System.Windows.Forms.TextBox
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents txt_EgressUpdateInt As System.Windows.Forms.TextBox
    Friend WithEvents tab_General As System.Windows.Forms.TabPage
    Friend WithEvents cmb_ExcelLocation As System.Windows.Forms.ComboBox
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents cmb_FileLocation As System.Windows.Forms.ComboBox
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents txt_TextSize As System.Windows.Forms.TextBox
    Friend WithEvents chk_StopAnalysisWhenOutside As System.Windows.Forms.CheckBox
    Friend WithEvents chk_WeightWidth As System.Windows.Forms.CheckBox
    Friend WithEvents lab_Colour As System.Windows.Forms.Label
    Friend WithEvents cmd_Colour As System.Windows.Forms.Button
    Friend WithEvents grp_NormalEgress As System.Windows.Forms.GroupBox
    Friend WithEvents rad_NoAssumeFullEgress As System.Windows.Forms.RadioButton
    Friend WithEvents rad_YesRestrictEgress As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txt_EgressTimeStep As System.Windows.Forms.TextBox
    Friend WithEvents rad_Latin As System.Windows.Forms.RadioButton
    Friend WithEvents rad_Monte As System.Windows.Forms.RadioButton
    Friend WithEvents grp_Sampling As System.Windows.Forms.GroupBox
    Friend WithEvents Label62 As System.Windows.Forms.Label
    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents txt_FED_Lethal As System.Windows.Forms.TextBox
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents txt_MaxSmkTemp As System.Windows.Forms.TextBox
    Friend WithEvents cmd_Dist As System.Windows.Forms.Button
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents txt_Iterations As System.Windows.Forms.TextBox
    Friend WithEvents cmd_PersonHeightDist As System.Windows.Forms.Button
    Friend WithEvents cmd_DistWalkingSpeedPremovementTime As System.Windows.Forms.Button
    Friend WithEvents grp_EgressTimes As System.Windows.Forms.Panel
    Friend WithEvents Label69 As System.Windows.Forms.Label
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents txt_PercentSmkLayerFull As System.Windows.Forms.TextBox
    Friend WithEvents Label70 As System.Windows.Forms.Label
    Friend WithEvents Label71 As System.Windows.Forms.Label
    Friend WithEvents txt_MinVisibility As System.Windows.Forms.TextBox
    Friend WithEvents Label72 As System.Windows.Forms.Label
    Friend WithEvents Label73 As System.Windows.Forms.Label
#End Region

End Class
