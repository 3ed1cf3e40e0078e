''' <summary>
''' Shows a table in a grid: the changer table (frmMain.btnPreview) or a query result (frmMain.btnPreviewSql).
''' </summary>
Public Class frmPreview

End Class
