''' <summary>
''' Layouts of the main window as other forms compare them with frmMain.ActiveStage; each value is
''' that of the matching frmMain Stages member.
''' </summary>
Public Enum CalsaVelState
    Show1 = 3
End Enum
