''' <summary>
''' Empty code-behind class for the information window that the help button opens.
''' </summary>
Public Class frmSQLServerToolsInfo
End Class
