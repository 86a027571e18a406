' Moves tuning tables between the connected device, the editor windows and disk. Reading starts
' with a type chosen in a dialog. readMap1 or readPumpdata then fetch raw bytes through readdata,
' decode big-endian 16-bit words via readTemp, range-check each value and hand the tables to
' tableForm_Create or pumpForm_Create. Saving goes the other way: saveMAPfile and savePUMPfile
' write a quoted header and one line per table row from the child form, then mark it saved, while
' savePUMPAsfile and exportCsvAsfile first ask for a path with SaveFileDialog. Both reads need the
' connection shown by ConnectToolStripMenuItem.Checked, and both stop at the first out-of-range
' value without creating a form.
Imports System.IO
Imports System.IO.Ports

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' savePUMPAsfile adds each saved pump file path to this list.
    ''' </summary>
    Public WithEvents mruList As CMRmedia.MRUMenu

    Public subdata()() As Decimal
    Public fullpathname() As String

    ' --- File Save for CSV
    Public Sub saveMAPfile(ByVal filenames As String, ByVal childFrm As TableForm)
        Dim Tempstring1 As String
        Dim TempFileNo As Integer

        Dim ii As Integer = 0
        TempFileNo = FreeFile()
        FileOpen(TempFileNo, filenames, OpenMode.Output)

        ' Only the text after the last backslash is kept as the title; with no backslash
        ' LastIndexOf gives -1, so the whole string is used.
        Tempstring1 = filenames.ToString.Substring(filenames.ToString.LastIndexOf("\") + 1)
        ' Every field of the header line is quoted; the last field is the type name selected by
        ' the child form's dataType.
        PrintLine(TempFileNo, """Version"",""" & DATAFILENAME & """,""" & DATAFILEVER & """,""" & DATAMODEL & """,""" & DATATYPE_CONST(childFrm.dataType) & Chr(34))
        PrintLine(TempFileNo, """WriteDate""," + Chr(34) & childFrm.writedate & Chr(34))
        ' The save time is stored on the form before it is written, so the form and the file carry
        ' the same value.
        childFrm.savedate = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")
        PrintLine(TempFileNo, """SaveDate""," + Chr(34) & childFrm.savedate & Chr(34))
        ' Title and Comment are written unquoted, unlike the header lines above them.
        PrintLine(TempFileNo, """Title""," & Tempstring1)
        PrintLine(TempFileNo, """Comment""," & childFrm.comment)

        PrintLine(TempFileNo, """MAP""")

        ' Writes 21 rows labelled 0% to 100% in steps of 5, each with one value per speed column
        ' at one decimal; grid row 20-i is read, so the "0%" line (i=0) comes from grid row 20.
        For i As Integer = 0 To 20
            Dim anstr As String = """" & CStr(i * 5) & "%" & """"
            Dim TempData As Decimal
            For j As Integer = 0 To SPDCOLUM(childFrm.dataType) - 1
                TempData = childFrm.DataGridViewUserControl1.Item(j, 20 - i).Value
                anstr += "," + TempData.ToString("F1")
            Next
            PrintLine(TempFileNo, anstr)
        Next

        Dim SubDataArray As Decimal
        ' The last line holds the sub table, one value per speed column, after the label "SUB".
        Dim anstr2 As String = """SUB"""
        For i As Integer = 0 To SPDCOLUM(childFrm.dataType) - 1
            SubDataArray = childFrm.subdata(i)
            anstr2 += "," + SubDataArray.ToString("F1")
        Next
        PrintLine(TempFileNo, anstr2)

        ' File name and path are stored only once every line is written, and saveFlag is set only
        ' after the file is closed.
        childFrm.filename = Tempstring1
        childFrm.fullpathname = filenames

        'MAP Close
        'SUB Close
        FileClose(TempFileNo)
        childFrm.saveFlag = True
        MessageBox.Show(My.Resources.savefile_Complete, My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub ReadToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim f1 As New Form19
        Dim Btype As String = Nothing
        ' If the dialog is cancelled, Btype stays Nothing, no Case matches and nothing is read.
        If f1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Btype = f1.result
        End If
        f1.Dispose()

        Select Case Btype
            ' The four map choices become type indices 0 to 3, which index SPDCOLUM, MAP_BANK and
            ' the other per-type arrays.
            Case "INJECTIONADJ"
                readMap1(0)
            Case "INJECTION"
                readMap1(1)
            Case "IGNITION"
                readMap1(2)
            Case "IGNITIONADJ"
                readMap1(3)
            Case "ACCELPUMP"
                readPumpdata()
        End Select
    End Sub

    Function readMap1(ByVal dtype As Integer) As Boolean
        ' The Connect menu item's checked state serves as the connection flag; one Connect attempt
        ' is made, and the read is dropped if the item is still unchecked.
        If ConnectToolStripMenuItem.Checked = False Then
            Connect()
            If ConnectToolStripMenuItem.Checked = False Then Return False
        End If

        Dim version As String

        'FO0-1   FF2-3   FO4-5
        '32*21                                 byte*2
        Dim fueldata(SPDCOLUM(dtype), 20) As Decimal

        '32                                      byte*2
        Dim subdata1(SPDCOLUM(dtype)) As Decimal

        ' 32                                  byte
        Dim model As String
        Dim writedate As String
        Dim typestring As String

        Dim filename As String

        ' 256                               byte
        Dim comment As String

        '----SUB etc.
        If SPDCOLUM(dtype) > 32 Then
            ' MAP
            If readdata(My.Resources.title_data_read, MAP_BANK(dtype), MAP_BANK(dtype) + 8) = False Then Return False
        Else
            ' A table of at most 32 columns needs only one bank; wider tables also request
            ' MAP_BANK+8.
            If readdata(My.Resources.title_data_read, MAP_BANK(dtype)) = False Then Return False
        End If

        For spcol As Integer = 0 To SPDCOLUM(dtype) - 1
            For th As Integer = 0 To 20
                Dim data_temp As Decimal
                If spcol < 32 Then
                    ' Each value is a big-endian 16-bit word at byte (th*32+spcol)*2, with rows
                    ' always 32 words wide; e.g. th=1, spcol=3 reads bytes 70 and 71.
                    data_temp = readTemp(((th * 32 + spcol) * 2) + 0) * 256 + _
                                readTemp(((th * 32 + spcol) * 2) + 1)
                Else
                    ' Columns from 32 on use the same row layout, but shifted FLASHBLOCKSIZE bytes
                    ' into the second block.
                    data_temp = readTemp(((th * 32 + spcol - 32) * 2) + 0 + FLASHBLOCKSIZE) * 256 + _
                                readTemp(((th * 32 + spcol - 32) * 2) + 1 + FLASHBLOCKSIZE)
                End If

                'signed のとき
                If MAP_SIGNFLAG(dtype) = True AndAlso data_temp >= &H8000 Then
                    ' For signed types, raw words at or above &H8000 are two's complement; e.g.
                    ' &HFFF6 (65526) becomes -10 before scaling.
                    data_temp = data_temp - &H10000
                End If
                ' Dividing by MAP_POINTADJUST gives the displayed value; exportCsvAsfile
                ' multiplies by the same factor to get back the stored integer.
                data_temp /= MAP_POINTADJUST(dtype)

                ' Any value outside the type's range is taken as a failed transfer. The message
                ' names the cell's throttle percent and rpm, the progress dialog is closed, and no
                ' form is created.
                If data_temp > VALUE_MAX(dtype) Or data_temp < VALUE_MIN(dtype) Then
                    MessageBox.Show(My.Resources.comm_failure_num & _
                                    vbLf & "Map Th=" & th * 5 & "% Rpm=" & spcol * SPDRESOLUTION(dtype) & " Read=" & data_temp & vbLf + vbLf, _
                                    My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ProgDialog.Close()
                    Return False
                End If

                ' Storing at row 20-th puts the highest throttle row first in the array.
                fueldata(spcol, 20 - th) = data_temp

            Next
        Next

        For spcol As Integer = 0 To SPDCOLUM(dtype) - 1
            Dim data_temp As Decimal

            ' The sub table starts at byte 1344, right after the 21 rows of 32 words (21*32*2 =
            ' 1344).
            data_temp = readTemp((spcol * 2) + 1344) * 256 + _
                        readTemp((spcol * 2) + 1344 + 1)

            ' Sub values are always treated as signed and carry one implied decimal; e.g. raw 125
            ' gives 12.5.
            If data_temp >= &H8000 Then
                data_temp = data_temp - &H10000
            End If
            data_temp /= 10

            If data_temp > SUBFORM_Y_MAX(dtype) Or data_temp < SUBFORM_Y_MIN(dtype) Then
                MessageBox.Show(My.Resources.comm_failure_num & _
                                vbLf & "SUB DATA Rpm=" & spcol * SPDRESOLUTION(dtype) & " Read=" & data_temp & vbLf + vbLf, _
                                My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ProgDialog.Close()
                Return False
            End If

            subdata1(spcol) = data_temp

        Next

        ' The text fields sit at fixed offsets. NUL padding is trimmed here, and trailing spaces
        ' are trimmed in the call below.
        version = ByteToString(&H600, 32).Trim(Chr(0))

        model = ByteToString(&H620, 32).Trim(Chr(0))

        writedate = ByteToString(&H640, 32).Trim(Chr(0))

        typestring = ByteToString(&H660, 32).Trim(Chr(0))

        filename = ByteToString(&H680, 128).Trim(Chr(0))

        comment = ByteToString(&H700, 256).Trim(Chr(0))

        ' The form is built only after every map and sub value has passed its range check.
        tableForm_Create(fueldata, subdata1, _
                         dtype, _
                         typestring.TrimEnd(), _
                         filename.TrimEnd(), _
                         "", _
                         writedate.TrimEnd(), _
                         "", _
                         version.TrimEnd(), _
                         model.TrimEnd(), _
                         comment.TrimEnd())

        Return True
    End Function

    Function readPumpdata() As Boolean
        If ConnectToolStripMenuItem.Checked = False Then
            Connect()
            If ConnectToolStripMenuItem.Checked = False Then Return False
        End If

        Dim data As Decimal

        Dim Switch As Decimal
        Dim Between As Decimal
        Dim pumpdata(2, 16) As Decimal

        Dim accelpumpSwitch As Boolean
        Dim accelpumpBetween As Decimal

        Dim version As String
        Dim model As String
        Dim writedate As String
        Dim typestring As String

        Dim filename As String
        Dim comment As String

        ' Pump data uses one bank: bytes 0-1 hold the switch and bytes 2-3 the interval.
        If readdata(My.Resources.title_data_read, PUMP_BANK) = False Then Return False

        Switch = readTemp(0) * 256 + readTemp(1)
        ' Only a raw value of exactly 1 turns the pump on; any other value reads as off.
        If Switch = 1 Then
            accelpumpSwitch = True
        Else
            accelpumpSwitch = False
        End If

        Between = readTemp(2) * 256 + readTemp(3)
        ' The interval is clamped to 100..5000 and then divided by 1000, so raw 50 gives 0.1 and
        ' raw 6000 gives 5.0.
        If Between < 100 Then Between = 100
        If Between > 5000 Then Between = 5000
        accelpumpBetween = Between / 1000

        For th As Integer = 0 To 1
            For spcol As Integer = 0 To 15
                ' Two tables of 16 big-endian words start at bytes 32 and 64; e.g. th=1, spcol=2
                ' reads bytes 68 and 69. These values are not scaled or sign-converted.
                data = readTemp((th + 1) * 32 + (spcol * 2) + 0) * 256 + _
                       readTemp((th + 1) * 32 + (spcol * 2) + 1)

                ' Limits come from the y_max/y_min arrays on pumpForm, one pair per table, and the
                ' comparison is done in Single.
                If CSng(data) > pumpForm.y_max(th) Or CSng(data) < pumpForm.y_min(th) Then
                    MessageBox.Show(My.Resources.comm_failure_num & _
                                    vbLf & "Map =" & th & " Rpm=" & spcol & " Read=" & data & vbLf + vbLf, _
                                    My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ProgDialog.Close()
                    Return False
                End If
                pumpdata(th, spcol) = data
            Next
        Next


        ' Text fields are read from the same offsets as in readMap1.
        version = ByteToString(&H600, 32).Trim(Chr(0))

        model = ByteToString(&H620, 32).Trim(Chr(0))

        writedate = ByteToString(&H640, 32).Trim(Chr(0))

        typestring = ByteToString(&H660, 32).Trim(Chr(0))

        filename = ByteToString(&H680, 128).Trim(Chr(0))

        comment = ByteToString(&H700, 256).Trim(Chr(0))

        pumpForm_Create(pumpdata, accelpumpSwitch, accelpumpBetween, _
                        typestring.TrimEnd(), _
                        filename.TrimEnd(), _
                        "", _
                        writedate.TrimEnd(), _
                        "", _
                        version.TrimEnd(), _
                        model.TrimEnd(), _
                        comment.TrimEnd())

        Return True
    End Function

    Sub savePUMPAsfile(ByVal childFrm As pumpForm)
        Dim Pumpname As String
        Dim Pumpext As String

        Dim saveFileDlg As New SaveFileDialog
        Dim rtn As DialogResult

        Pumpname = PUMP_NAME
        Pumpext = PUMP_EXT

        saveFileDlg.Title = My.Resources.savefileform_title
        ' The filter offers only the pump extension.
        saveFileDlg.Filter = "ENIGMA Fire+ " & Pumpname & " MAP data file(*" & Pumpext & ")|*" & Pumpext
        saveFileDlg.FilterIndex = 1
        saveFileDlg.RestoreDirectory = True

        ' The dialog opens with the form's current file name.
        saveFileDlg.FileName = childFrm.filename

        'ダイアログを表示する
        rtn = saveFileDlg.ShowDialog()

        'OK ボタンが押されたのか
        If (rtn <> Windows.Forms.DialogResult.Cancel) Then
            ' The extension is appended when the last four characters differ, so a name typed
            ' without it still gets it.
            If Microsoft.VisualBasic.Right(saveFileDlg.FileName, 4) <> Pumpext Then
                saveFileDlg.FileName += Pumpext
            End If

            ' Any result other than Cancel is treated as a confirmed path.
            savePUMPfile(saveFileDlg.FileName, childFrm)

            ' The path joins the recent list only after savePUMPfile has written and closed the
            ' file.
            mruList.AddItem(saveFileDlg.FileName)

        End If
    End Sub

    ' --- File Save for CSV
    Public Sub savePUMPfile(ByVal filenames As String, ByVal childFrm As pumpForm)
        Dim Tempstring1 As String
        Dim TempFileNo As Integer

        Dim ii As Integer = 0
        TempFileNo = FreeFile()
        FileOpen(TempFileNo, filenames, OpenMode.Output)

        Tempstring1 = filenames.ToString.Substring(filenames.ToString.LastIndexOf("\") + 1)
        ' The header has the same layout as in saveMAPfile, but the type field is always the accel
        ' pump type.
        PrintLine(TempFileNo, """Version"",""" & DATAFILENAME & """,""" & DATAFILEVER & """,""" & DATAMODEL & """,""" & DATATYPE_ACCELPUMP & Chr(34))
        PrintLine(TempFileNo, """WriteDate""," + Chr(34) & childFrm.writedate & Chr(34))
        childFrm.savedate = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")
        PrintLine(TempFileNo, """SaveDate""," + Chr(34) & childFrm.savedate & Chr(34))
        PrintLine(TempFileNo, """Title""," & Tempstring1)
        PrintLine(TempFileNo, """Comment""," & childFrm.comment)

        ' The switch is written as 1 or 0, the values readPumpdata maps to on and off.
        If childFrm.accelpumpSwitch = True Then
            PrintLine(TempFileNo, """Switch"",1")
        Else
            PrintLine(TempFileNo, """Switch"",0")
        End If
        ' Between is stored in the file with three decimal places, as the ECU keeps it in
        ' thousandths.
        PrintLine(TempFileNo, """Between""," & childFrm.accelpumpBetween.ToString("F3"))

        ' Each pump table becomes one line labelled "MAP0" or "MAP1", with 16 values at one
        ' decimal.
        For th As Integer = 0 To 1
            Dim anstr As String = """" & "MAP" & CStr(th) & """"
            Dim TempData As Decimal
            For spcol As Integer = 0 To 15
                TempData = childFrm.pumpdata(th, spcol)
                anstr += "," + TempData.ToString("F1")
            Next
            PrintLine(TempFileNo, anstr)
        Next

        ' As in saveMAPfile, the form's names are updated before the file is closed and saveFlag
        ' is set after.
        childFrm.filename = Tempstring1
        childFrm.fullpathname = filenames

        'MAP Close
        'SUB Close
        FileClose(TempFileNo)
        childFrm.saveFlag = True
        MessageBox.Show(My.Resources.accelpumpsavefile_Complete, My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Sub exportCsvAsfile(ByVal childFrm As TableForm)
        Dim Writename As String
        Dim Writeext As String

        Dim saveFileDlg As New SaveFileDialog
        Dim rtn As DialogResult

        Writename = MAP_NAME(childFrm.dataType)
        Writeext = MAP_EXT(childFrm.dataType)

        saveFileDlg.Title = My.Resources.savefileform_title
        saveFileDlg.Filter = "CSV data file(*.csv)|*.csv"
        saveFileDlg.FilterIndex = 1
        saveFileDlg.RestoreDirectory = True

        saveFileDlg.FileName = Writename
        saveFileDlg.FileName = childFrm.filename

        ' Mid is 1-based, so position Length-3 is the fourth character from the end; a name like
        ' "run.map" loses its three-letter extension before the dialog opens.
        If Mid(saveFileDlg.FileName, saveFileDlg.FileName.Length - 3, 1) = "." Then
            saveFileDlg.FileName = Microsoft.VisualBasic.Left(saveFileDlg.FileName, saveFileDlg.FileName.Length - 4)
        End If

        'ダイアログを表示する
        rtn = saveFileDlg.ShowDialog()

        'OK ボタンが押されたのか
        If (rtn <> Windows.Forms.DialogResult.Cancel) Then

            ' Any name not ending in ".csv" gets it appended, even if it already has another
            ' extension.
            If Microsoft.VisualBasic.Right(saveFileDlg.FileName, 4) <> ".csv" Then
                saveFileDlg.FileName += ".csv"
            End If

            Dim data, sub_data As Integer
            Dim ansstr As String
            Dim i, j As Integer
            Dim newfilenum As Integer
            j = 0
            newfilenum = FreeFile()
            FileOpen(newfilenum, saveFileDlg.FileName, OpenMode.Output)
            ' Rows come out in the same 0%-first order as in saveMAPfile, each as a tab-indented
            ' brace list. Values are scaled back by MAP_POINTADJUST and rounded into an Integer,
            ' so with a factor of 10 a cell of 12.3 is written as 123.
            For i = 0 To 20
                ansstr = vbTab
                For z_num As Integer = 0 To SPDCOLUM(childFrm.dataType) - 1
                    data = childFrm.DataGridViewUserControl1.Item(z_num, 20 - i).Value * MAP_POINTADJUST(childFrm.dataType)
                    If z_num = 0 Then ansstr += "{" Else ansstr += ","
                    ansstr += data.ToString("D")
                Next
                ansstr += "}"
                ' Every row except the last ends with a comma, so the 21 rows form one
                ' comma-separated list.
                If i < 20 Then ansstr += ","
                PrintLine(newfilenum, ansstr)
            Next

            ' The sub row is written only for types flagged in SUBFORM_FLAG, after a blank line,
            ' and is scaled by 10 to undo the division done in readMap1.
            If SUBFORM_FLAG(childFrm.dataType) = True Then
                PrintLine(newfilenum, "")
                ansstr = vbTab
                For z_num As Integer = 0 To SPDCOLUM(childFrm.dataType) - 1
                    sub_data = childFrm.subdata(z_num) * 10
                    If z_num = 0 Then ansstr += "{" Else ansstr += ","
                    ansstr += sub_data.ToString("D")
                Next
                ansstr += "}"
                PrintLine(newfilenum, ansstr)
            End If
            ' The confirmation shows only after the file is closed; nothing is written or shown if
            ' the dialog was cancelled.
            FileClose(newfilenum)

            MessageBox.Show(My.Resources.savefile_Complete, My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
End Class
