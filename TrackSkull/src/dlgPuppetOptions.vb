''' <summary>
''' Manages a dialog of per-channel servo settings. On load, each channel's servo, min, default, max
''' and reverse controls are enabled to match its enable checkbox, and groupboxBS and the two pValue
''' fields are enabled based on the card chosen in frmMain.cmbCard. The CheckedChanged handler keeps
''' those controls in step as boxes are toggled. The Validating handler checks each numeric text box
''' as focus leaves it. OK checks servo-number uniqueness and min ≤ default ≤ max before returning
''' OK, and the form is hidden rather than closed.
''' </summary>
Public Class dlgPuppetOptions
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        'Verify that no servo numbers are repeated and the Min.Def.Max values are all fine
        'Check for unique servo numbers

        For iCnt = 0 To 10 Step 1
            ' The outer loop stops at 10 because the inner loop starts at iCnt + 1, so index 10 is
            ' compared only with 11.
            If pEnable(iCnt).Checked Then
                ' Starting at iCnt + 1 compares each pair of entries 0 to 11 once, the power,
                ' battle-switch and eye channels included. A shared number counts as a duplicate
                ' only when both channels are enabled.
                For iCnt2 = iCnt + 1 To 11 Step 1
                    ' AndAlso skips the servo comparison whenever the second channel is unchecked.
                    If pEnable(iCnt2).Checked AndAlso pServo(iCnt).Value = pServo(iCnt2).Value Then
                        MessageBox.Show("All channels must have a unique servo number.", "Duplicate Servo Number(s)", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' Only the first duplicate is reported, and the dialog stays open with
                        ' DialogResult unchanged.
                        Exit Sub
                    End If
                Next
            End If
        Next

        'Check for Max > Default > Min
        For iCnt = 0 To 5 Step 1
            ' Only entries 0 to 5 get the range check, and unchecked channels are skipped, so
            ' their values may be in any order.
            If pEnable(iCnt).Checked Then
                ' CInt makes this a numeric comparison, so "9" is less than "10". Equal values
                ' pass, for example min 500 and default 500.
                If CInt(pMin(iCnt).Text) > CInt(pDefault(iCnt).Text) Then
                    MessageBox.Show("All MINIMUM values must be less than or equal to the DEFAULT values.", "Servo value error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                If CInt(pDefault(iCnt).Text) > CInt(pMax(iCnt).Text) Then
                    MessageBox.Show("All MAXIMUM values must be greater than or equal to the DEFAULT values.", "Servo value error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
        Next

        DialogResult = DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub Enable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnX.CheckedChanged, chkEnY.CheckedChanged, chkEnZ.CheckedChanged, _
        chkEnJS1.CheckedChanged, chkEnJS2.CheckedChanged, chkEnJS3.CheckedChanged, chkEnJSB1.CheckedChanged, chkEnJSB2.CheckedChanged, chkEnJSB3.CheckedChanged, _
        chkEnPWR.CheckedChanged, chkEnBS.CheckedChanged, chkEYE.CheckedChanged

        ' Entry 11's checkbox also governs pValue(0), which sits outside the per-channel arrays
        ' handled below.
        If sender.Name = pEnable(11).Name Then
            pValue(0).Enabled = sender.Checked
        End If

        For i = 0 To pEnable.Length - 1 Step 1
            ' Matching is by control Name through late binding on sender, and the loop stops at
            ' the first match.
            If sender.Name = pEnable(i).Name Then
                pServo(i).Enabled = sender.Checked
                pMax(i).Enabled = sender.Checked
                pDefault(i).Enabled = sender.Checked
                pMin(i).Enabled = sender.Checked
                pReverse(i).Enabled = sender.Checked
                Exit Sub
            End If
        Next
    End Sub

    Private Sub dlgPuppetOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Set the enable state for the servo parameters
        If frmMain.cmbCard.Text = "DMX BoC" Then
            groupboxBS.Enabled = True
        Else
            groupboxBS.Enabled = False
        End If

        For i = 0 To pEnable.Length - 1 Step 1
            pServo(i).Enabled = pEnable(i).Checked
            pMax(i).Enabled = pEnable(i).Checked
            pDefault(i).Enabled = pEnable(i).Checked
            pMin(i).Enabled = pEnable(i).Checked
            pReverse(i).Enabled = pEnable(i).Checked
        Next
        pValue(0).Enabled = pEnable(11).Checked
        ' Contains is a case-sensitive substring test, so any card text holding "LOR" enables
        ' pValue(1).
        pValue(1).Enabled = frmMain.cmbCard.Text.Contains("LOR")
    End Sub

   Private Sub txtMinX_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtMinX.Validating, txtMaxX.Validating, _
        txtMinY.Validating, txtMaxY.Validating, txtMinZ.Validating, txtMaxZ.Validating, txtMinJS1.Validating, txtMaxJS1.Validating, txtMinJS2.Validating, txtMaxJS2.Validating _
        , txtMinJS3.Validating, txtMaxJS3.Validating, txtMinJSB1.Validating, txtMaxJSB1.Validating, txtMinJSB2.Validating, txtMaxJSB2.Validating _
        , txtMinJSB3.Validating, txtMaxJSB3.Validating, txtDfltX.Validating, txtDfltY.Validating, txtDfltZ.Validating, txtDfltJS1.Validating _
        , txtDfltJS2.Validating, txtDfltJS3.Validating

        ' The order matters: IsNumeric guards CDbl, and the magnitude test guards CInt. For
        ' example, "3000000000" is caught before CInt could overflow. Setting e.Cancel keeps focus
        ' in the box.
        If Not IsNumeric(sender.text) Then MessageBox.Show("Value must be numeric") : e.Cancel = True : Exit Sub
        If Math.Abs(CDbl(sender.text)) > Integer.MaxValue Then MessageBox.Show("Value is too large.") : e.Cancel = True : Exit Sub
        ' CInt rounds first, so "-0.4" becomes 0 and is accepted, while "-0.6" becomes -1 and is
        ' rejected.
        If CInt(sender.text) < 0 Then MessageBox.Show("Value must be non-negative.") : e.Cancel = True : Exit Sub

    End Sub
End Class
