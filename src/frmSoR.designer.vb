Partial Class frmSoR
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnusCreateNewVersion As System.Windows.Forms.MenuItem
    Friend WithEvents mnusEditVersion As System.Windows.Forms.MenuItem
    Friend WithEvents mnusRemoveVersion As System.Windows.Forms.MenuItem
    Friend WithEvents cmuHeads As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPromote As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDemote As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMakeMeASeries As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMakeMeAHeading As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMakeMeASubHeading As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMakeMeARateHeading As System.Windows.Forms.MenuItem
    Friend WithEvents scGridsAndMarkup As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlMarkUps_IAmAMarkup As System.Windows.Forms.Panel
    Friend WithEvents cboMarkUps_MarkUpGroup As System.Windows.Forms.ComboBox
    Friend WithEvents lblMarkUps_ThisRateMarksUpAs As System.Windows.Forms.Label
    Friend WithEvents lbMarkUps_Affects As System.Windows.Forms.ListBox
    Friend WithEvents lblMarkUps_Affects As System.Windows.Forms.Label
    Friend WithEvents lbMarkUps_NotAffects As System.Windows.Forms.ListBox
    Friend WithEvents lblMarkUps_NotAffects As System.Windows.Forms.Label
    Friend WithEvents btnMarkUps_MoveToNotAffects As System.Windows.Forms.Button
    Friend WithEvents btnMarkUps_MoveToAffects As System.Windows.Forms.Button
    Friend WithEvents btnMarkUps_MoveToNotAffectedBy As System.Windows.Forms.Button
    Friend WithEvents lbMarkUps_NotAffectedBy As System.Windows.Forms.ListBox
    Friend WithEvents btnMarkUps_MoveToAffectedBy As System.Windows.Forms.Button
    Friend WithEvents lblMarkUps_AffectedBy As System.Windows.Forms.Label
    Friend WithEvents lblMarkUps_NotAffectedBy As System.Windows.Forms.Label
    Friend WithEvents lbMarkUps_AffectedBy As System.Windows.Forms.ListBox
    Friend WithEvents pnlMarkUps_Affects As System.Windows.Forms.Panel
    Friend WithEvents splitAffected_AffectedBy As System.Windows.Forms.Splitter
    Friend WithEvents pnlMarkUps_AffectedBy As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cboMarkUps_CalcMethod As System.Windows.Forms.ComboBox
    Friend WithEvents cboMarkUps_ApplyTo As System.Windows.Forms.ComboBox
    Friend WithEvents lblMarkUps_ApplyTo As System.Windows.Forms.Label
    Friend WithEvents lblMarkUps_CalcMethod As System.Windows.Forms.Label
    Friend WithEvents btnMarkUps_MakeExclusive As System.Windows.Forms.Button
    Friend WithEvents scMarkUp_Affects As System.Windows.Forms.SplitContainer
    Friend WithEvents scMarkUp_AffectedBy As System.Windows.Forms.SplitContainer
    Friend WithEvents mnuApplyMarkUpsFromPrevVersion As System.Windows.Forms.MenuItem
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCopyCalcMarkupFromPrevRow As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMakeMeANormalRate As System.Windows.Forms.MenuItem
End Class
