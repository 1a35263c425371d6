' Windows Forms form declaring one horizontal scroll bar field.
Partial Public Class frmStorico
    Inherits System.Windows.Forms.Form

#Region " Variables declaration "

    ''' <summary>
    ''' WithEvents lets this class's methods handle its events through Handles clauses.
    ''' </summary>
    Private WithEvents sbTime As System.Windows.Forms.HScrollBar

#End Region

End Class
