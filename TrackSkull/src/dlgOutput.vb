''' <summary>
''' Turns the recorded readings in modVarsFunc.dblReadings (intReadingsTotal rows by nine columns)
''' into an export file, either a VSA text file or an LOR XML sequence, chosen by three radio
''' buttons. Nine rows of controls, held at matching indexes in oEnable, oServo, oMin, oDefault,
''' oMax and oReverse, set each output channel. Columns 0 to 5 are scaled around the default, and
''' columns 6 to 8 are two-state: max when the reading is 1, min otherwise. Load and the enable
''' boxes grey out disabled rows, btnCopy fills rows from the p-prefixed arrays, and
''' Number_Validating checks each box as it loses focus. OK_Button_Click runs the cross-field checks
''' and only then calls ExportVSA or ExportLOR, which write the file and close the dialog with OK; a
''' failed check leaves it open.
''' </summary>
Public Class dlgOutput

    ''' <summary>
    ''' Only an OK result copies the chosen path into txtFile, which both exports open for writing;
    ''' cancelling keeps the previous path.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

        If dlgSaveFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtFile.Text = dlgSaveFile.FileName
        End If

    End Sub

    ''' <summary>
    ''' Each row's editable controls start out matching its enable box. The export format is then
    ''' preselected from frmMain's card combo, and any text other than the two LOR entries selects
    ''' VSA.
    ''' </summary>
    Private Sub dlgOuput_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim i As Integer
        For i = 0 To 8
            oServo(i).Enabled = oEnable(i).Checked
            oMax(i).Enabled = oEnable(i).Checked
            oDefault(i).Enabled = oEnable(i).Checked
            oMin(i).Enabled = oEnable(i).Checked
            oReverse(i).Enabled = oEnable(i).Checked
        Next i

        ' Setting a radio here also raises radVSA_CheckedChanged whenever radVSA's checked state
        ' changes, which rewrites the file extension.
        If frmMain.cmbCard.Text = "LOR" Then
            radLOR.Checked = True
        ElseIf frmMain.cmbCard.Text = "LOR (DMX)" Then
            radLOR_DMX.Checked = True
        Else
            radVSA.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all nine enable boxes. It finds the row by matching the late-bound
    ''' sender's Name against oEnable, so a box must sit in oEnable under its own name or nothing
    ''' changes.
    ''' </summary>
    Private Sub Enable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnJS1.CheckedChanged, chkEnJS2.CheckedChanged, chkEnJS3.CheckedChanged, chkEnX.CheckedChanged, chkEnY.CheckedChanged, chkEnZ.CheckedChanged, chkEnJSB1.CheckedChanged, chkEnJSB2.CheckedChanged, chkEnJSB3.CheckedChanged

        Dim i As Integer
        For i = 0 To 8
            If sender.Name = oEnable(i).Name Then
                oServo(i).Enabled = sender.Checked
                oMax(i).Enabled = sender.Checked
                oDefault(i).Enabled = sender.Checked
                oMin(i).Enabled = sender.Checked
                oReverse(i).Enabled = sender.Checked
                Exit For
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Row i is overwritten from the p-prefixed arrays at the same index. Setting
    ''' oEnable(i).Checked raises Enable_CheckedChanged when the state changes, which updates that
    ''' row's enabled controls too.
    ''' </summary>
    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        Dim i As Integer

        For i = 0 To 8
            oEnable(i).Checked = pEnable(i).Checked
            oMax(i).Text = pMax(i).Text
            oDefault(i).Text = pDefault(i).Text
            oMin(i).Text = pMin(i).Text
            oReverse(i).Checked = pReverse(i).Checked
        Next i

        oValue(1).Value = pValue(1).Value

    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the box until the text is numeric, fits an Integer and is at least
    ''' zero.
    ''' </summary>
    Private Sub Number_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtMinJS3.Validating, txtMaxJS3.Validating, txtMinJSB3.Validating, txtMaxJSB3.Validating, txtDfltJS3.Validating, txtMinJS2.Validating, txtMaxJS2.Validating, txtMinJSB2.Validating, txtMaxJSB2.Validating, txtDfltJS2.Validating, txtMinJS1.Validating, txtMaxJS1.Validating, txtMinJSB1.Validating, txtMaxJSB1.Validating, txtDfltJS1.Validating, txtMinX.Validating, txtMaxX.Validating, txtMinY.Validating, txtMaxY.Validating, txtMinZ.Validating, txtMaxZ.Validating, txtDfltX.Validating, txtDfltY.Validating, txtDfltZ.Validating

        If Not IsNumeric(sender.text) Then
            MessageBox.Show("Value must be numeric")
            e.Cancel = True
        ElseIf Math.Abs(CDbl(sender.text)) > Integer.MaxValue Then
            MessageBox.Show("Value is too large.")
            e.Cancel = True
        ElseIf CInt(sender.text) < 0 Then
            MessageBox.Show("Value must be non-negative.")
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Checks run in a fixed order. The first failure shows a message and returns with the dialog
    ''' still open, so no file is touched until every check before the export call passes.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        Dim i, j As Integer

        ' Each enabled row is compared with every later enabled row, so each pair is tested once;
        ' disabled rows may share any number. Example: rows 0 and 4 both enabled on channel 3
        ' fail, but with row 4 disabled they pass.
        For i = 0 To 7
            If oEnable(i).Checked Then
                For j = i + 1 To 8
                    If oEnable(j).Checked Then
                        If oServo(i).Value = oServo(j).Value Then
                            MessageBox.Show("All channels must have a unique channel number.", "Duplicate Channel Number(s)", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                    End If
                Next j
            End If
        Next i

        ' Only rows 0 to 5 need min <= default <= max, because only they are scaled around the
        ' default; rows 6 to 8 use only min and max.
        For i = 0 To 5
            If oEnable(i).Checked Then
                If CInt(oMin(i).Text) > CInt(oDefault(i).Text) Then
                    MessageBox.Show("All MINIMUM values must be less than or equal to the DEFAULT values.", "Servo value error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                ElseIf CInt(oDefault(i).Text) > CInt(oMax(i).Text) Then
                    MessageBox.Show("All MAXIMUM values must be greater than or equal to the DEFAULT values.", "Servo value error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
        Next i

        ' intReadingsTotal is the row count both exports loop over. This check also guarantees
        ' ExportLOR always has an open run to close.
        If intReadingsTotal < 1 Then
            MessageBox.Show("No recording found. You need to record something first!", "Blank Recording", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Answering No returns to the dialog so the path can be changed. Yes lets the export
        ' replace the file, since both exports open it with append set to False.
        If My.Computer.FileSystem.FileExists(txtFile.Text) = True Then
            If MessageBox.Show("File " & txtFile.Text & " already exists." & Chr(13) & Chr(10) & _
                               "Do you want to replace it?", "Save As", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                Exit Sub
            End If
        End If

        If radVSA.Checked = True Then
            ExportVSA()
        Else
            ' Channel number 0 is refused only on the LOR path, where oServo's value becomes the
            ' circuit attribute.
            For i = 0 To 8
                If oEnable(i).Checked Then
                    If oServo(i).Value = 0 Then
                        MessageBox.Show("LOR does not support ""0"" as a Track number.", "LOR Export Check", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End If
            Next i
            ExportLOR()
        End If

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes the VSA text file in two passes over the same data. The first pass counts outputs
    ''' that repeat their channel's previous value, so the header can hold the number of event lines
    ''' before any are written. The second pass writes one line per changed value. Both passes must
    ''' compute outputs the same way, or the header count will not match the lines that follow.
    ''' </summary>
    Private Sub ExportVSA()

        Dim oMaxLocal(8) As Integer
        Dim oDefaultLocal(8) As Integer
        Dim oMinLocal(8) As Integer
        Dim iScale(5) As Integer
        Dim oServoLocal(8) As Integer
        Dim oEnabled(8) As Boolean

        Dim intPointsUsed(8) As Integer
        Dim output(8) As Integer

        Dim intDupCheck As Integer
        Dim i As Integer
        Dim outFile As IO.StreamWriter

        Try
            outFile = New IO.StreamWriter(txtFile.Text, False)
        Catch exp As Exception
            MessageBox.Show(exp.Message, "Error while opening file", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        'Store the axis values in their own variables since the functions will be changing them
        For i = 0 To 8
            ' Assigning Text to an Integer converts it implicitly with rounding. intPointsUsed
            ' starts at -1, which differs from any output of zero or more, so each channel's first
            ' reading counts as a change.
            oMaxLocal(i) = oMax(i).Text
            oDefaultLocal(i) = oDefault(i).Text
            oMinLocal(i) = oMin(i).Text
            oServoLocal(i) = oServo(i).Value
            oEnabled(i) = oEnable(i).Checked
            intPointsUsed(i) = -1
        Next i

        'Determine the scaling for the files
        For i = 0 To 5
            ' The scale is the larger of the two spans around the default, so a reading of 1 or -1
            ' reaches the farther limit and the nearer side is clamped. Example: min 500, default
            ' 1500, max 2000 gives spans 500 and 1000, so the scale is 1000; reading 0.6 gives
            ' 2100, clamped to 2000, and -0.6 gives 900.
            If (oMaxLocal(i) - oDefaultLocal(i)) > (oDefaultLocal(i) - oMinLocal(i)) Then
                iScale(i) = oMaxLocal(i) - oDefaultLocal(i)
            Else
                iScale(i) = oDefaultLocal(i) - oMinLocal(i)
            End If
            ' A negative scale mirrors outputs about the default; with the numbers above, 0.6 then
            ' gives 900.
            If oReverse(i).Checked = True Then
                iScale(i) = -1 * iScale(i)
            End If
        Next i

        'Get total # of enabled channels
        Dim intChannels As Integer = 0
        Dim j As Integer
        ' All nine enabled rows count, analog and two-state, because the header assumes one line
        ' per reading per enabled channel before repeats are removed.
        For i = 0 To 8
            If oEnabled(i) Then
                intChannels += 1
            End If
        Next i

        ' intDupCheck totals the readings whose output equals the previous output on the same
        ' channel; these are exactly the lines the second pass skips.
        intDupCheck = 0
        For i = 0 To intReadingsTotal - 1
            'Scale the data for the output file
            For j = 0 To 5
                If oEnabled(j) Then
                    ' The Double product is stored into an Integer, which rounds to nearest
                    ' (halves to even), and the result is then clamped into min..max.
                    output(j) = modVarsFunc.dblReadings(i, j) * iScale(j) + oDefaultLocal(j)
                    If output(j) > oMaxLocal(j) Then output(j) = oMaxLocal(j)
                    If output(j) < oMinLocal(j) Then output(j) = oMinLocal(j)
                    If output(j) <> intPointsUsed(j) Then
                        intPointsUsed(j) = output(j)
                    Else
                        intDupCheck += 1
                    End If
                End If
            Next j

            ' Two-state channels take max only when the reading is exactly 1, and min for anything
            ' else, such as 0 or 0.5.
            For j = 6 To 8
                If oEnabled(j) Then
                    output(j) = modVarsFunc.dblReadings(i, j)
                    If output(j) = 1 Then
                        output(j) = oMaxLocal(j)
                    Else
                        output(j) = oMinLocal(j)
                    End If

                    If output(j) <> intPointsUsed(j) Then
                        intPointsUsed(j) = output(j)
                    Else
                        intDupCheck += 1
                    End If
                End If
            Next j
        Next i

        ' Resetting the sentinel starts the write pass from the same state as the counting pass.
        For j = 0 To 8
            intPointsUsed(j) = -1
        Next j

        ' The header is the number of possible lines minus the skipped ones. Example: 100
        ' readings, 3 enabled channels and 40 repeats give " 260". The Boolean is passed to the
        ' WriteLine(String, Object) format overload and adds nothing, since the text holds no
        ' placeholders.
        outFile.WriteLine(" " & CStr(intReadingsTotal * intChannels - intDupCheck), False)
        For i = 0 To intReadingsTotal - 1

            'Scale the data for the output file
            For j = 0 To 5
                If oEnabled(j) Then
                    output(j) = modVarsFunc.dblReadings(i, j) * iScale(j) + oDefaultLocal(j)
                    If output(j) > oMaxLocal(j) Then output(j) = oMaxLocal(j)
                    If output(j) < oMinLocal(j) Then output(j) = oMinLocal(j)
                    If output(j) <> intPointsUsed(j) Then
                        intPointsUsed(j) = output(j)
                        ' Each event line holds 0, the channel number, start step i, end step i +
                        ' 1 and the value twice. Steps whose value is unchanged write nothing.
                        outFile.WriteLine("0  " & oServoLocal(j) & "  " & i & "  " & i + 1 & "  " & output(j) & "  " & output(j), True)
                    End If
                End If
            Next j

            For j = 6 To 8
                If oEnabled(j) Then
                    output(j) = modVarsFunc.dblReadings(i, j)
                    If output(j) = 1 Then
                        output(j) = oMaxLocal(j)
                    Else
                        output(j) = oMinLocal(j)
                    End If

                    If output(j) <> intPointsUsed(j) Then
                        intPointsUsed(j) = output(j)
                        outFile.WriteLine("0  " & oServoLocal(j) & "  " & i & "  " & i + 1 & "  " & output(j) & "  " & output(j), True)
                    End If
                End If
            Next j
        Next i

        outFile.Close()

        MessageBox.Show("Export has been saved to " & txtFile.Text & "." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                        "To import this file into VSA, select [Tools] then [Import...] or press F7." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                        "If you receive an import error, check your settings within VSA by pressing F3.", _
                        "Export Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' DialogResult is set to OK before Close, so the code that called ShowDialog can tell the
        ' export completed.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    ''' <summary>
    ''' Writes an LOR XML sequence: one channel element with effects per enabled row, then a
    ''' freeform timing grid with one mark per reading, then a track that lists the channels by
    ''' savedIndex. Each channel is run-length coded: a run of equal outputs becomes one effect, and
    ''' a new run starts at the reading where the value changes.
    ''' </summary>
    Private Sub ExportLOR()

        Dim oMaxLocal(8) As Integer
        Dim oDefaultLocal(8) As Integer
        Dim oMinLocal(8) As Integer

        Dim iScale(5) As Integer

        Dim output(8) As Integer

        Dim oServoLocal(8) As Integer

        Dim oEnabled(8) As Boolean

        Dim i, j, k As Integer

        Dim intValue As Integer ' The current state of the channel
        Dim intState As Integer ' startCentisecond
        ' Reading k starts at Math.Round(k * 3.32) centiseconds. Example: 100 readings span 332
        ' centiseconds, and reading 2 starts at Math.Round(6.64) = 7.
        Dim dblCentisConst As Double = 3.32 'to maintain sync w/ music

        Dim outFile As IO.StreamWriter

        Dim intPointsUsed(8) As Integer
        Dim intLink As Integer

        'Store the axis values in their own variables since the functions will be changing them
        'and we dont want to change the originals since the parameters are universal
        For i = 0 To 8
            oMaxLocal(i) = oMax(i).Text
            oDefaultLocal(i) = oDefault(i).Text
            oMinLocal(i) = oMin(i).Text
            oServoLocal(i) = oServo(i).Value
            oEnabled(i) = oEnable(i).Checked
            intValue = -1
        Next i

        'Determine the scaling for the files
        For i = 0 To 5
            ' This is the same scale rule as ExportVSA, and with the sign flip below, outputs
            ' match ExportVSA's for the same settings.
            If (oMaxLocal(i) - oDefaultLocal(i)) > (oDefaultLocal(i) - oMinLocal(i)) Then
                iScale(i) = oMaxLocal(i) - oDefaultLocal(i)
            Else
                iScale(i) = oDefaultLocal(i) - oMinLocal(i)
            End If
        Next i

        ' Each checked oReverse box flips the sign, as in the VSA export.
        For i = 0 To 5
            If oReverse(i).Checked = True Then
                iScale(i) = -1 * iScale(i)
            End If
        Next i

        Try
            outFile = New IO.StreamWriter(txtFile.Text, False)
        Catch exp As Exception
            MessageBox.Show(exp.Message, "Error while opening file", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        outFile.WriteLine("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no""?>")
        ' CStr of a Date with no time part gives only the date, in the current culture's short
        ' format.
        outFile.WriteLine("<sequence saveFileVersion=""8"" createdAt=""" & CStr(Now().Date) & """>")
        outFile.WriteLine(" " & vbTab & "<channels>")

        ' j is a local Integer that starts at 0, so savedIndex numbers enabled channels 1, 2, 3
        ' and so on in row order, continuing through the loop for rows 6 to 8.
        For i = 0 To 5
            If oEnabled(i) Then
                j += 1
                outFile.WriteLine(vbTab & vbTab & "<channel name=""Track" & i & _
                                  """ color=""16777215"" centiseconds=""" & CStr(Math.Round(intReadingsTotal * dblCentisConst)) & _
                                  """ deviceType=""LOR"" unit=""" & CStr(numLORUnit.Value) & _
                                   """ circuit=""" & CStr(oServo(i).Value) & """ savedIndex=""" & j & """>")
                ' intPointsUsed(i) serves here as a run flag: 0 means no run has started, and 1
                ' means intValue and intState hold the current run's value and starting reading.
                ' intValue and intState are shared by all channels, so this reset keeps one
                ' channel's last run out of the next.
                intPointsUsed(i) = 0
                For k = 0 To intReadingsTotal - 1
                    output(i) = modVarsFunc.dblReadings(k, i) * iScale(i) + oDefaultLocal(i)

                    'Make sure the recording stays within the min and max
                    If output(i) > oMaxLocal(i) Then output(i) = oMaxLocal(i)
                    If output(i) < oMinLocal(i) Then output(i) = oMinLocal(i)

                    Select Case intPointsUsed(i)
                        Case 0
                            intValue = output(i)
                            intState = k
                            intPointsUsed(i) = 1
                        Case 1
                            ' A change closes the current run as an effect from intState to k that
                            ' goes from the run's value to the new value, then opens a new run at
                            ' k. Example: outputs 10, 10, 20 at readings 0, 1, 2 give an effect
                            ' from 0 to 7, going from 10 to 20.
                            If output(i) <> intValue Then
                                If radLOR_DMX.Checked Then
                                    ' The DMX option changes only the effect type name; the
                                    ' attributes and values are the same.
                                    outFile.WriteLine(vbTab & vbTab & vbTab & "<effect type=""DMX intensity"" startCentisecond=""" & Math.Round(intState * dblCentisConst) & """ endCentisecond=""" & Math.Round(k * dblCentisConst) & _
                                                      """ startIntensity=""" & intValue & """ endIntensity=""" & output(i) & """/>")
                                Else
                                    outFile.WriteLine(vbTab & vbTab & vbTab & "<effect type=""intensity"" startCentisecond=""" & Math.Round(intState * dblCentisConst) & """ endCentisecond=""" & Math.Round(k * dblCentisConst) & _
                                                      """ startIntensity=""" & intValue & """ endIntensity=""" & output(i) & """/>")
                                End If
                                intValue = output(i)
                                intState = k
                                intPointsUsed(i) = 1
                                ' Nothing - dont add anything if the state has not changed
                            Else
                            End If
                    End Select
                Next k
                ' After the last reading, the open run is written at a constant intensity up to
                ' the sequence end. Continuing the example with 3 readings: an effect from 7 to
                ' Math.Round(9.96) = 10 at intensity 20.
                If radLOR_DMX.Checked Then
                    outFile.WriteLine(vbTab & vbTab & vbTab & "<effect type=""DMX intensity"" startCentisecond=""" & Math.Round(intState * dblCentisConst) & """ endCentisecond=""" & Math.Round(intReadingsTotal * dblCentisConst) & """ intensity=""" & intValue & """/>")
                Else
                    outFile.WriteLine(vbTab & vbTab & vbTab & "<effect type=""intensity"" startCentisecond=""" & Math.Round(intState * dblCentisConst) & """ endCentisecond=""" & Math.Round(intReadingsTotal * dblCentisConst) & """ intensity=""" & intValue & """/>")
                End If
                outFile.WriteLine(vbTab & vbTab & "</channel>")
            End If
        Next i

        ' Two-state rows use the same run coding, but each effect carries one constant intensity
        ' instead of a start and end pair.
        For i = 6 To 8
            If oEnable(i).Checked Then
                j += 1
                outFile.WriteLine(vbTab & vbTab & "<channel name=""Track" & i & _
                                  """ color=""16777215"" centiseconds=""" & CStr(Math.Round(intReadingsTotal * dblCentisConst)) & _
                                  """ deviceType=""LOR"" unit=""" & CStr(numLORUnit.Value) & _
                                   """ circuit=""" & CStr(oServo(i).Value) & """ savedIndex=""" & j & """>")
                intPointsUsed(i) = 0
                For k = 0 To intReadingsTotal - 1
                    ' A reading of exactly 1 maps to max; any other reading maps to min.
                    output(i) = modVarsFunc.dblReadings(k, i)
                    If output(i) = 1 Then
                        output(i) = oMaxLocal(i)
                    Else
                        output(i) = oMinLocal(i)
                    End If
                    Select Case intPointsUsed(i)
                        Case 0
                            intValue = output(i)
                            intState = k
                            intPointsUsed(i) = 1
                        Case 1
                            If output(i) <> intValue Then
                                If radLOR_DMX.Checked Then
                                    outFile.WriteLine(vbTab & vbTab & vbTab & "<effect type=""DMX intensity"" startCentisecond=""" & Math.Round(intState * dblCentisConst) & """ endCentisecond=""" & Math.Round(k * dblCentisConst) & _
                                                      """ intensity=""" & intValue & """/>")
                                Else
                                    outFile.WriteLine(vbTab & vbTab & vbTab & "<effect type=""intensity"" startCentisecond=""" & Math.Round(intState * dblCentisConst) & """ endCentisecond=""" & Math.Round(k * dblCentisConst) & _
                                                      """ intensity=""" & intValue & """/>")
                                End If
                                intValue = output(i)
                                intState = k
                                intPointsUsed(i) = 1
                                ' Nothing - dont add anything if the state has not changed
                            Else
                            End If
                    End Select
                Next k
                If radLOR_DMX.Checked Then
                    outFile.WriteLine(vbTab & vbTab & vbTab & "<effect type=""DMX intensity"" startCentisecond=""" & Math.Round(intState * dblCentisConst) & """ endCentisecond=""" & Math.Round(intReadingsTotal * dblCentisConst) & """ intensity=""" & intValue & """/>")
                Else
                    outFile.WriteLine(vbTab & vbTab & vbTab & "<effect type=""intensity"" startCentisecond=""" & Math.Round(intState * dblCentisConst) & """ endCentisecond=""" & Math.Round(intReadingsTotal * dblCentisConst) & """ intensity=""" & intValue & """/>")
                End If
                outFile.WriteLine(vbTab & vbTab & "</channel>")
            End If
        Next i

        outFile.WriteLine(" " & vbTab & "</channels>")
        outFile.WriteLine(vbTab & "<timingGrids>")
        outFile.WriteLine(vbTab & vbTab & "<timingGrid saveID=""0"" type=""freeform"">")
        ' The grid has one mark per reading, at the same rounded centiseconds used for effect
        ' boundaries, so effect edges fall on marks.
        For intLink = 0 To intReadingsTotal - 1
            outFile.WriteLine("           <timing centisecond=""" & Math.Round(intLink * dblCentisConst) & """/>")
        Next
        outFile.WriteLine(vbTab & vbTab & "</timingGrid>")
        outFile.WriteLine(vbTab & "</timingGrids>")
        outFile.WriteLine(vbTab & "<tracks>")
        outFile.WriteLine(vbTab & vbTab & "<track totalCentiseconds=""" & Math.Round(intReadingsTotal * dblCentisConst) & """ timingGrid=""0"">")
        outFile.WriteLine(vbTab & vbTab & vbTab & "<channels>")
        ' savedIndex is renumbered from 1 over rows 0 to 8, the same order the channel elements
        ' were written in, so each entry points at that row's channel. Changing either order
        ' breaks this link.
        j = 0
        For i = 0 To 8
            If oEnable(i).Checked Then
                j += 1
                outFile.WriteLine(vbTab & vbTab & vbTab & vbTab & "<channel savedIndex=""" & j & """/>")
            End If
        Next i
        outFile.WriteLine(vbTab & vbTab & vbTab & "</channels>")
        outFile.WriteLine(vbTab & vbTab & vbTab & "<loopLevels/>")
        outFile.WriteLine(vbTab & vbTab & "</track>")
        outFile.WriteLine(vbTab & "</tracks>")
        outFile.WriteLine(vbTab & "<animation rows=""40"" columns=""60"" image="""" hideControls=""false""/>")
        outFile.WriteLine("</sequence>")

        outFile.Close()

        MessageBox.Show("LOR Sequence has been saved to " & txtFile.Text & ".", "Export Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    ''' <summary>
    ''' Runs when radVSA becomes checked or unchecked, so choosing either LOR option lands in the
    ''' Else branch.
    ''' </summary>
    Private Sub radVSA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radVSA.CheckedChanged

        If radVSA.Checked = True Then
            dlgSaveFile.Filter = "*.txt|*.txt"
            ' The last three characters of the path are replaced with the new extension, so
            ' "show.lms" becomes "show.txt".
            txtFile.Text = txtFile.Text.Remove(txtFile.Text.Length - 3) & "txt"
        Else
            dlgSaveFile.Filter = "*.lms|*.lms"
            txtFile.Text = txtFile.Text.Remove(txtFile.Text.Length - 3) & "lms"
        End If

    End Sub
End Class
