Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents chkBatchSubs As System.Windows.Forms.CheckBox
    Friend WithEvents prgScanRmsLeft As System.Windows.Forms.ProgressBar
    Friend WithEvents labDetBitdepth As System.Windows.Forms.Label
    Friend WithEvents labDetChannels As System.Windows.Forms.Label
    Friend WithEvents fraIfaceAmp As System.Windows.Forms.GroupBox
    Friend WithEvents fraIfaceRMS As System.Windows.Forms.GroupBox
    Friend WithEvents labDetRate As System.Windows.Forms.Label
    Friend WithEvents picDetRmsLeft As System.Windows.Forms.PictureBox
    Friend WithEvents labDetRmsPosLeft As System.Windows.Forms.Label
    Friend WithEvents labClickablePost As System.Windows.Forms.LinkLabel
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents labDetRmsPosRight As System.Windows.Forms.Label
    Friend WithEvents labDetRmsRight As System.Windows.Forms.Label
    Friend WithEvents picDetRmsRight As System.Windows.Forms.PictureBox
    Friend WithEvents prgScanRmsRight As System.Windows.Forms.ProgressBar
    Friend WithEvents prgFolderProcess As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents fraChannelSelect As System.Windows.Forms.GroupBox
    Friend WithEvents radChanSelectR As System.Windows.Forms.RadioButton
    Friend WithEvents radChanSelectX As System.Windows.Forms.RadioButton
    Friend WithEvents radChanSelectL As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceReverb As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceExpander As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceWidth As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceTapeSim As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceClipper As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceRMS As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceAmp As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceLimiter As System.Windows.Forms.RadioButton
    Friend WithEvents labIfaceDescribeGood As System.Windows.Forms.Label
    Friend WithEvents labIfaceDescribeBad As System.Windows.Forms.Label
    Friend WithEvents labFidelitySpecs As System.Windows.Forms.Label
    Friend WithEvents fraIfaceNoise As System.Windows.Forms.GroupBox
    Friend WithEvents fraIfaceWarmth As System.Windows.Forms.GroupBox
    Friend WithEvents fraIfaceWidth As System.Windows.Forms.GroupBox
    Friend WithEvents fraIfaceReverb As System.Windows.Forms.GroupBox
    Friend WithEvents fraIfaceClipper As System.Windows.Forms.GroupBox
    Friend WithEvents radInterfaceDither As System.Windows.Forms.RadioButton
    Friend WithEvents fraIfaceDither As System.Windows.Forms.GroupBox
    Friend WithEvents fraPreviewWindow As System.Windows.Forms.GroupBox
    Friend WithEvents labChPrevFrom As System.Windows.Forms.Label
    Friend WithEvents labChPrevTo As System.Windows.Forms.Label
End Class
