Partial Class frmMain
	Inherits System.Windows.Forms.Form
	
	Friend WithEvents scrPreviewLocation As System.Windows.Forms.HScrollBar
	Friend WithEvents picSrcChR As System.Windows.Forms.PictureBox
	Friend WithEvents picSrcChL As System.Windows.Forms.PictureBox
	Friend WithEvents chkBypass As System.Windows.Forms.CheckBox
	Friend WithEvents cmdPreviewStop As System.Windows.Forms.Button
	Friend WithEvents cmdPreviewPause As System.Windows.Forms.Button
	Friend WithEvents cmdPreviewPlay As System.Windows.Forms.Button
	Friend WithEvents labChPrevToAbout As System.Windows.Forms.Label
	Friend WithEvents labChPrevFromAbout As System.Windows.Forms.Label
	Friend WithEvents fraHelpPanel As System.Windows.Forms.GroupBox
	Friend WithEvents labAdviceFooter As System.Windows.Forms.Label
	Friend WithEvents labAdviceBody As System.Windows.Forms.Label
	Friend WithEvents labAdviceHeader2 As System.Windows.Forms.Label
	Friend WithEvents labAdviceHeader1 As System.Windows.Forms.Label
	Friend WithEvents trkParam As System.Windows.Forms.TrackBar
	Friend WithEvents labEffParamDb As System.Windows.Forms.Label
	Friend WithEvents labEffParamPcent As System.Windows.Forms.Label
	Friend WithEvents fraInterfaceTemplate As System.Windows.Forms.GroupBox
	Friend WithEvents picGimble As System.Windows.Forms.PictureBox
	Friend WithEvents trkVerticalB As System.Windows.Forms.TrackBar
	Friend WithEvents trkVerticalA As System.Windows.Forms.TrackBar
	Friend WithEvents trkHorizontalB As System.Windows.Forms.TrackBar
	Friend WithEvents trkHorizontalA As System.Windows.Forms.TrackBar
	Friend WithEvents labGimblePcent As System.Windows.Forms.Label
	Friend WithEvents labGimbleDbels As System.Windows.Forms.Label
	Friend WithEvents chkGimbleBypass As System.Windows.Forms.CheckBox
	Friend WithEvents cmdGimbleStop As System.Windows.Forms.Button
	Friend WithEvents cmdGimblePause As System.Windows.Forms.Button
	Friend WithEvents cmdGimblePlay As System.Windows.Forms.Button
	Friend WithEvents cmdGimbleType1 As System.Windows.Forms.Button
	Friend WithEvents cmdGimbleType2 As System.Windows.Forms.Button
	Friend WithEvents labPreviewNote As System.Windows.Forms.Label
	Friend WithEvents picClickablePre As System.Windows.Forms.PictureBox
	Friend WithEvents booUseNoisegate As System.Windows.Forms.Timer
	Friend WithEvents picSpkOpen As System.Windows.Forms.PictureBox
	Friend WithEvents picSpkSave As System.Windows.Forms.PictureBox
	Friend WithEvents picHelp As System.Windows.Forms.PictureBox
End Class
