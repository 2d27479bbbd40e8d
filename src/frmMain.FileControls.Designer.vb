Partial Class frmMain
    Inherits System.Windows.Forms.Form


    Friend WithEvents cmdOpenFile As System.Windows.Forms.Button
    Friend WithEvents cmdSaveFileAs As System.Windows.Forms.Button
    Friend WithEvents labOpenFile As System.Windows.Forms.Label
    Friend WithEvents labSaveFileAs As System.Windows.Forms.Label
    Friend WithEvents cmdProcess As System.Windows.Forms.Button
    Friend WithEvents prgFileProcess As System.Windows.Forms.ProgressBar
    Friend WithEvents fraDstChannels As System.Windows.Forms.GroupBox
    Friend WithEvents radOutCh2 As System.Windows.Forms.RadioButton
    Friend WithEvents radOutCh1 As System.Windows.Forms.RadioButton
    Friend WithEvents fraDstBitdepth As System.Windows.Forms.GroupBox
    Friend WithEvents radOutBit08 As System.Windows.Forms.RadioButton
    Friend WithEvents radOutBit32 As System.Windows.Forms.RadioButton
    Friend WithEvents radOutBit24 As System.Windows.Forms.RadioButton
    Friend WithEvents radOutBit16 As System.Windows.Forms.RadioButton
    Friend WithEvents radOutBit08dither As System.Windows.Forms.RadioButton
    Friend WithEvents fraSrcBitChanRate As System.Windows.Forms.GroupBox
    Friend WithEvents fraSrcRMS As System.Windows.Forms.GroupBox
    Friend WithEvents fraSrcTime As System.Windows.Forms.GroupBox
    Friend WithEvents labDetRmsLeft As System.Windows.Forms.Label
    Friend WithEvents labDetLength As System.Windows.Forms.Label
    Friend WithEvents fraInterfaceSelect As System.Windows.Forms.GroupBox
    Friend WithEvents fraIfaceLimit As System.Windows.Forms.GroupBox
    Friend WithEvents fraFileMode As System.Windows.Forms.GroupBox
    Friend WithEvents radFileSingle As System.Windows.Forms.RadioButton
    Friend WithEvents radFileBatch As System.Windows.Forms.RadioButton
    Friend WithEvents cmdOpenFolder As System.Windows.Forms.Button
    Friend WithEvents cmdSaveFolder As System.Windows.Forms.Button
    Friend WithEvents labOpenFolder As System.Windows.Forms.Label
    Friend WithEvents labSaveFolder As System.Windows.Forms.Label
    Friend WithEvents radOutBitSrc As System.Windows.Forms.RadioButton
    Friend WithEvents radOutChSrc As System.Windows.Forms.RadioButton
End Class
