''' <summary>
''' 設定画面: PG1 が Form1 から渡された Setting をその場で編集し、閉じると Form1 が保存する。
''' </summary>
Public Class frmSetting

End Class
