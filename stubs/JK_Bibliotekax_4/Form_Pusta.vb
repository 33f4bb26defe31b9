' Part of the working replacement of the library JK_Bibliotekax_4, written for this project.
''' <summary>
''' The base form of the program's windows: a strip at the top with the options menu (which opens
''' the parameter editor) and a status strip at the bottom with the status label.
''' </summary>
Public Class Form_Pusta
    Inherits Form

    Public SS_Gorny As StatusStrip
    Public TSDDB_Opcje As ToolStripDropDownButton
    Public WithEvents _Form_Opcje As ContextMenuStrip
    Public WithEvents TSMI_Parametry As ToolStripMenuItem
    Public SS_Dolny As StatusStrip
    Public TSL_Status As ToolStripStatusLabel

    Public Sub New()
        _Form_Opcje = New ContextMenuStrip With {.Name = "_Form_Opcje"}
        TSMI_Parametry = New ToolStripMenuItem("Parametry programu...") With {.Name = "TSMI_Parametry"}
        _Form_Opcje.Items.Add(TSMI_Parametry)
        TSDDB_Opcje = New ToolStripDropDownButton("Opcje") With {.Name = "TSDDB_Opcje", .DropDown = _Form_Opcje}
        SS_Gorny = New StatusStrip With {.Name = "SS_Gorny", .Dock = DockStyle.Top, .SizingGrip = False}
        SS_Gorny.Items.Add(TSDDB_Opcje)

        TSL_Status = New ToolStripStatusLabel With {.Name = "TSL_Status", .Spring = True,
            .TextAlign = ContentAlignment.MiddleLeft, .ImageAlign = ContentAlignment.MiddleLeft}
        SS_Dolny = New StatusStrip With {.Name = "SS_Dolny", .Dock = DockStyle.Bottom}
        SS_Dolny.Items.Add(TSL_Status)

        Controls.Add(SS_Gorny)
        Controls.Add(SS_Dolny)
    End Sub

    Private Sub TSMI_Parametry_Click(sender As Object, e As EventArgs) Handles TSMI_Parametry.Click
        Using Okno As New Form_Parametry
            Okno.ShowDialog(Me)
        End Using
    End Sub

End Class
