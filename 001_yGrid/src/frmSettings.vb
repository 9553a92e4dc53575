Imports LibLorbetoWin.Globals

''' <summary>
''' Tools > Settings: shows and sets the settings that ReadSettings reads and a user may change. OK
''' stores them in cSettings, which frmMain then saves and rereads; Cancel changes nothing.
''' </summary>
Public Class frmSettings
    Inherits Form

    ''' <summary>
    ''' The windows' switches: setting key and caption. Each is on unless set off, as ReadSettings
    ''' reads them.
    ''' </summary>
    Private Shared ReadOnly UseKeys(,) As String = {{"UseRelative", "Relative"}, {"UseStatus", "Player"}, {"UseHazards", "Hazard warning"},
                                                    {"UseSpeedWarning", "Pit speed warning"}, {"UseEntries", "Entries"}, {"UseTrackForm", "Event details"},
                                                    {"UseAlertsBar", "Alerts bar"}, {"UseTiming", "Timing"}, {"UseShiftLights", "Shift lights"}}

    ''' <summary>
    ''' NumericUpDown accepts a Value only within Minimum to Maximum, so the font size read from
    ''' cSettings in New has to lie between MinFontSize and MaxFontSize.
    ''' </summary>
    Friend numFontSize As New NumericUpDown With {.Minimum = MinFontSize, .Maximum = MaxFontSize}
    Friend numUpdatesPerSec As New NumericUpDown With {.Minimum = 1, .Maximum = 30}
    ''' <summary>
    ''' DropDownList allows only the three listed sizes; their indexes 0 to 2 stand for the stored
    ''' ShifterScale values 1 to 3.
    ''' </summary>
    Friend cboShifterScale As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    ''' <summary>
    ''' Holds the window switches' check boxes in the same order as the rows of UseKeys, so index i
    ''' pairs them again in btnOK_Click.
    ''' </summary>
    Friend chkUse As New List(Of CheckBox)
    ''' <summary>
    ''' WithEvents is what lets btnOK_Click attach with Handles btnOK.Click.
    ''' </summary>
    Friend WithEvents btnOK As New Button With {.Text = "OK"}
    ''' <summary>
    ''' Its DialogResult closes the dialog as Cancel without any handler, so nothing is written to
    ''' cSettings.
    ''' </summary>
    Private btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Settings"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        ' Enter clicks OK and so runs btnOK_Click; Esc acts as Cancel.
        AcceptButton = btnOK
        CancelButton = btnCancel

        ' Two columns put each label beside its input; AutoSize together with the form's
        ' GrowAndShrink fits the dialog to whatever the panel holds.
        Dim Panel As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
        numFontSize.Value = cSettings.sGet("AppFontSize", DefaultFontSize)
        numUpdatesPerSec.Value = cSettings.sGet("UpdatesPerSec", UpdatesPerSecond)
        cboShifterScale.Items.AddRange({"Small", "Normal", "Large"})
        ' The stored scale is 1 to 3, so 1 is taken off to get the list index: the default 2
        ' selects index 1, "Normal".
        cboShifterScale.SelectedIndex = cSettings.sGet("ShifterScale", 2) - 1
        ' The table fills row by row, two controls to a row, so each label lands to the left of
        ' its own input.
        Panel.Controls.AddRange({New Label With {.Text = "Font size", .AutoSize = True}, numFontSize,
                                 New Label With {.Text = "Updates a second", .AutoSize = True}, numUpdatesPerSec,
                                 New Label With {.Text = "Shift lights size (next start)", .AutoSize = True}, cboShifterScale})

        ' GetUpperBound(0) is the last row of UseKeys, 8 for its nine switches.
        For i As Integer = 0 To UseKeys.GetUpperBound(0)
            ' Column 0 is the settings key and column 1 the caption; the default True shows a
            ' switch that was never stored as checked.
            Dim chk As New CheckBox With {.Text = UseKeys(i, 1), .Checked = cSettings.sGet(UseKeys(i, 0), True), .AutoSize = True}
            chkUse.Add(chk)
            Panel.Controls.Add(chk)
            ' Spanning both columns puts each check box on a row of its own.
            Panel.SetColumnSpan(chk, 2)
        Next

        ' OK and Cancel share the last row.
        Panel.Controls.AddRange({btnOK, btnCancel})
        Controls.Add(Panel)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' NumericUpDown.Value is a Decimal, so it is turned into an Integer before it is stored.
        cSettings.sSet("AppFontSize", CInt(numFontSize.Value))
        cSettings.sSet("UpdatesPerSec", CInt(numUpdatesPerSec.Value))
        ' Adding 1 turns the list index back into the stored 1 to 3.
        cSettings.sSet("ShifterScale", cboShifterScale.SelectedIndex + 1)
        For i As Integer = 0 To UseKeys.GetUpperBound(0)
            cSettings.sSet(UseKeys(i, 0), chkUse(i).Checked)
        Next
        ' Setting DialogResult closes the modal dialog, and ShowDialog returns OK.
        DialogResult = DialogResult.OK
    End Sub

End Class
