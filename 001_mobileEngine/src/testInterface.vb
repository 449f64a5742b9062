' A Windows Forms test harness that drives a `mobile` object from button, combo-box and form-load
' handlers. Each handler creates its own `mobile`, passes text-box values or fixed arguments to
' one method, and shows the returned message or writes returned bytes to disk. Resource files are
' XML read into a DataSet: Button5_Click_1 fills ComboBox4 with intMessage items keyed by resID
' and puts the file path in TextBox11, and ComboBox4_SelectedIndexChanged reloads that file and
' decodes the chosen row's base64 resData into PictureBox1. Form load fills ComboBox1, and each
' selection cascades into ComboBox2 and then ComboBox3, whose selection Button9 sends on. Text
' boxes carry state between handlers, because dialog buttons fill the paths that other buttons
' later read.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Drawing.Image


Public Class testInterface
    ''' <summary>
    ''' Eleven entries with "#" twice; the last is the HTML non-breaking-space entity rather than a
    ''' plain space.
    ''' </summary>
    Private _AsciiChars() As String = {"#", "#", "@", "%", "=", "+", "*", ":", "-", ".", "&nbsp;"}
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim mob As New mobile

        ' The returned loginItem carries a success flag, an optional userFile byte array and a
        ' loginMessage, which both branches show.
        Dim _loginItem As loginItem = mob.login(TextBox1.Text.Trim, TextBox2.Text.Trim, TextBox22.Text.Trim)
        ' AndAlso reads userFile only after a successful login, so a failed login or a login
        ' without file data just shows the message.
        If _loginItem.successfulLogin = True AndAlso _loginItem.userFile IsNot Nothing Then
            Dim userFileData() As Byte = _loginItem.userFile
            Dim stream As New MemoryStream(userFileData)

            ' FileMode.Create truncates any existing file, so each successful login overwrites the
            ' previous dump, and FileStream throws if the folder does not exist.
            Dim fs As New FileStream("C:\Development\testing\testXML.xml", FileMode.Create, FileAccess.Write)
            ' WriteTo copies the whole underlying buffer whatever the stream's position is.
            stream.WriteTo(fs)
            fs.Close()

            MsgBox(_loginItem.loginMessage)
        Else
            MsgBox(_loginItem.loginMessage)

        End If

    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim mob As New mobile
        MsgBox(mob.getNoLoginAttempts(TextBox4.Text.Trim))
    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        ' Four filter entries, so the dialog opens on JPG, and the chosen path goes to TextBox3
        ' for Button4.
        OpenFileDialog1.Filter = "JPG (*.jpg)|*.jpg|BMP (*.bmp)|*.bmp|PNG (*.png)|*.png|All files (*.*)|*.*"
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            TextBox3.Text = OpenFileDialog1.FileName
        End If

    End Sub
    ''' <summary>
    ''' Each ASCII byte becomes eight zero-padded bits, e.g. "A" (65) gives "01000001";
    ''' Encoding.ASCII turns non-ASCII characters into "?" (63), giving "00111111".
    ''' </summary>
    Function ConvertToBinary(ByVal str As String) As String
        Dim sb As New StringBuilder()
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(str)

        For Each b As Byte In bytes
            sb.Append(Convert.ToString(b, 2).PadLeft(8, "0"c))
        Next

        Return sb.ToString()
    End Function
    Function ConvertToAscii(ByVal str As String) As String

        ' Removes every character other than 0 and 1, so separators are ignored, e.g. "01000001
        ' 01000010" becomes "0100000101000010" and decodes to "AB".
        Dim singleBit As String = Regex.Replace(str, "[^01]", "")

        ' A VB array bound is the last index, so 16 bits give bound 1 and two bytes; the cleaned
        ' input is expected to be a multiple of 8 bits long.
        Dim bytes(singleBit.Length / 8 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = Convert.ToByte(singleBit.Substring(i * 8, 8), 2)
        Next
        Return Encoding.ASCII.GetString(bytes)

    End Function
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        ' In VB an empty string equals Nothing, so blank fields fail these checks in order:
        ' resource file, then image, then name.
        If TextBox9.Text.Trim = Nothing Then
            MsgBox("Please select a resource file!", MsgBoxStyle.Critical, "Missing file")
        ElseIf TextBox3.Text.Trim = Nothing Then
            MsgBox("Please specify an image to add to the resource file!", MsgBoxStyle.Critical, "Missing file")
        ElseIf TextBox10.Text.Trim = Nothing Then
            MsgBox("Please specify a valid name for the resource file!", MsgBoxStyle.Critical, "Missing name")

        Else
            Dim mob As New mobile
            Dim sResID As Integer = 0

            ' Passes image path, resource name and resource file path, and gets back the new
            ' resource id shown in Label12.
            sResID = mob.addResourceToFile(TextBox3.Text.Trim, TextBox10.Text.Trim, TextBox9.Text.Trim)

            Label11.Text = "Added successfully"
            Label12.Text = "Resource ID = " & sResID
        End If


    End Sub
    ''' <summary>
    ''' Same body as FillDataSet: constraints are off while ReadXml loads, so rows that break
    ''' inferred keys still load, and Finally turns them back on whether reading succeeded or threw.
    ''' </summary>
    Private Function FillDataSetPlain(ByVal XMLfile As String) As DataSet
        Dim ds As New DataSet
        'Disable constraints  
        ds.EnforceConstraints = False
        Try
            ds.ReadXml(XMLfile)
            Return ds
        Catch ex As Exception
            Throw ex
        Finally
            ds.EnforceConstraints = True
        End Try

    End Function
    ''' <summary>
    ''' A null argument raises ArgumentNullException naming the parameter; malformed text raises
    ''' FormatException from Convert.
    ''' </summary>
    Public Function FromBase64(ByVal base64 As String) As Byte()
        If base64 Is Nothing Then
            Throw New ArgumentNullException("base64")
        End If
        Return Convert.FromBase64String(base64)
    End Function
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim ds As New DataSet
        Dim xml As New xmlHandler

        ds = xml.FillDataSet(TextBox9.Text.Trim)
        ' Single quotes are doubled so the Select filter stays a valid string literal, e.g. O'Neil
        ' becomes 'O''Neil'.
        Dim foundResources() As DataRow = ds.Tables("resource").Select("resName='" & TextBox10.Text.Trim.Replace("'", "''") & "'")


        If foundResources.Length > 0 Then
            Dim base64 As String = foundResources(0)("resData").ToString
            Dim filedata() As Byte = FromBase64(base64)
            Dim stm As New MemoryStream(filedata)

            ' FromStream comes from the System.Drawing.Image import, and the image needs its
            ' MemoryStream to stay open for as long as the image is used.
            PictureBox1.Image = FromStream(stm)


        End If

    End Sub
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click

        Dim iNoCorrect As Integer = 0

        ' CInt throws on non-numeric text in TextBox6.
        Dim iNoIterations As Integer = CInt(TextBox6.Text.Trim)
        ' The timing covers only the file-creation loop; the checking loop below is not timed.
        Dim dateStart As Date = Now
        For iter As Integer = 1 To iNoIterations
            Dim mob As New mobile

            ' Each pass writes createDataFile output to testFileN.txt in the temp folder,
            ' overwriting files from earlier runs with the same N.
            Dim resultBytes() As Byte = mob.createDataFile("RO", "A")
            Dim outstm As New MemoryStream(resultBytes)
            Dim fs1 As New FileStream(Path.Combine(Path.GetTempPath(), "testFile" & iter & ".txt"), FileMode.Create, FileAccess.Write)
            outstm.WriteTo(fs1)
            fs1.Close()
            fs1.Dispose()
            outstm.Close()
            outstm.Dispose()
        Next
        Dim dateEnd As Date = Now

        For iter As Integer = 1 To iNoIterations
            Dim sr As New StreamReader(Path.Combine(Path.GetTempPath(), "testFile" & iter & ".txt"))


            Dim strLine As String = Nothing


            sr.BaseStream.Position = 0 ' Set the stream position to the beginning of the file.
            If sr.Peek() > -1 Then
                strLine = sr.ReadLine() 'read just the top one

            End If

            ' Mid is 1-based, so this tests the ninth character of the first line; an empty file
            ' leaves strLine Nothing, Mid returns "" and the file is not counted.
            If Mid(strLine, 9, 1) = "r" Then iNoCorrect += 1

            sr.Close()
        Next
        ' DateDiff in seconds counts whole-second boundaries, so short runs can report 0; e.g. 10
        ' iterations over 3 seconds give 0.3 sec/file.
        Dim decNoSec As Decimal = DateDiff(DateInterval.Second, dateStart, dateEnd)
        Dim decAverage As Decimal = decNoSec / iNoIterations
        MsgBox("Completed." & vbNewLine & vbNewLine & "Application info:" & vbNewLine & "No. correct renditions = " & iNoCorrect & "/" & iNoIterations & vbNewLine & _
               "Time to complete: " & Math.Round(decNoSec, 2) & " sec" & vbNewLine & _
               "Average file processing time: " & Math.Round(decAverage, 4) & "sec/file", MsgBoxStyle.Information, "Successful renditions")

    End Sub
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click

        Dim mob As New mobile
        Dim registerMessage As New boolMessage
        ' Only the two text-box values vary; every other registerUser argument is fixed.
        registerMessage = mob.registerUser(TextBox8.Text.Trim, TextBox7.Text.Trim, 3, 1, "t", "t", 1, 1, Nothing)
        If registerMessage.booleanValue = True Then
            MsgBox(registerMessage.message, MsgBoxStyle.Information, "Success")
        Else
            MsgBox(registerMessage.message, MsgBoxStyle.Critical, "Unsuccessful")
        End If
    End Sub
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click

        ' The dialog only picks a name and nothing is written here; TextBox9 is then read by
        ' Button4 and Button23.
        SaveFileDialog1.Filter = "RESOURCE files (*.res)|*.res"
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            TextBox9.Text = SaveFileDialog1.FileName

        End If

    End Sub
    Private Sub testInterface_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim mob As New mobile
        ' A one-element argument array holding "0"; the query name tells retrieveIntMsgs which
        ' list to return.
        Dim pass(0) As String
        pass(0) = "0"
        Dim allCountries() As intMessage = mob.retrieveIntMsgs("getCountries", pass)
        For i As Integer = 0 To UBound(allCountries)
            ComboBox1.Items.Add(allCountries(i))
        Next

    End Sub
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged

        Dim mob As New mobile
        Dim pass(1) As String
        pass(0) = "0"
        ' Items returns Object, so intValue is resolved late-bound at run time from the selected
        ' country's intMessage.
        pass(1) = ComboBox1.Items(ComboBox1.SelectedIndex).intValue
        Dim allProvinces() As intMessage = mob.retrieveIntMsgs("getProvinces", pass)
        ' Clearing first stops provinces from an earlier country from piling up; ComboBox3 is not
        ' cleared here.
        ComboBox2.Items.Clear()
        For i As Integer = 0 To UBound(allProvinces)
            ComboBox2.Items.Add(allProvinces(i))
        Next

    End Sub
    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged

        Dim mob As New mobile
        Dim pass(1) As String
        pass(0) = "0"
        ' Same cascade one level down: the selected province's intValue selects the suburbs.
        pass(1) = ComboBox2.Items(ComboBox2.SelectedIndex).intValue
        Dim allSuburbs() As intMessage = mob.retrieveIntMsgs("getSuburbs", pass)
        ComboBox3.Items.Clear()
        For i As Integer = 0 To UBound(allSuburbs)
            ComboBox3.Items.Add(allSuburbs(i))
        Next

    End Sub
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click

        Dim mob As New mobile
        Dim booleanMessage As boolMessage

        ' Five fields for the "recordArea" insert; the second needs a suburb selected in
        ' ComboBox3, because SelectedItem is read directly.
        Dim row(4) As String
        row(0) = "827398729384"
        row(1) = ComboBox3.SelectedItem.intValue
        row(2) = "9"
        row(3) = "1"
        row(4) = "1"
        booleanMessage = mob.insertValues("recordArea", row)
        MsgBox(booleanMessage.message)


    End Sub
    Private Sub Button5_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        OpenFileDialog1.Filter = "res files (*.res)|*.res"
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then

            ComboBox4.Items.Clear()

            Dim ds As New DataSet
            Dim xml As New xmlHandler

            ' Uses this form's FillDataSet, not the xmlHandler instance created above.
            ds = FillDataSet(OpenFileDialog1.FileName)

            ' A Nothing filter makes Select return every row of the "resource" table.
            Dim foundResources() As DataRow = ds.Tables("resource").Select(Nothing)

            For i As Integer = 0 To UBound(foundResources)
                Dim resR As DataRow = foundResources(i)
                ' Each item keeps resID as its integer key and shows "resID : resName", e.g. "4 :
                ' logo"; ComboBox4_SelectedIndexChanged reads the key back through intValue.
                Dim currItem As New intMessage(CInt(resR("resID").ToString), resR("resID").ToString & " : " & resR("resName").ToString)
                ComboBox4.Items.Add(currItem)
            Next
            TextBox11.Text = OpenFileDialog1.FileName
        End If

    End Sub
    Private Function FillDataSet(ByVal XMLfile As String) As DataSet
        Dim ds As New DataSet
        'Disable constraints  
        ds.EnforceConstraints = False
        Try
            ds.ReadXml(XMLfile)
            Return ds
        Catch ex As Exception
            Throw ex
        Finally
            ds.EnforceConstraints = True
        End Try

    End Function
    Private Sub ComboBox4_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox4.SelectedIndexChanged

        ' TextBox11 holds the path Button5_Click_1 loaded; when it is empty, no file has been
        ' chosen and nothing happens.
        If TextBox11.Text <> "" Then

            Dim ds As New DataSet
            Dim xml As New xmlHandler

            Dim dset As DataSet = FillDataSet(TextBox11.Text.Trim)
            ' The selected item must be an intMessage added by Button5_Click_1, since the cast reads
            ' its intValue.
            Dim foundResources() As DataRow = dset.Tables("resource").Select("resID='" & CType(ComboBox4.Items(ComboBox4.SelectedIndex), intMessage).intValue & "'")


            If foundResources.Length > 0 Then
                Dim base64 As String = foundResources(0)("resData").ToString
                Dim filedata() As Byte = FromBase64(base64)
                Dim stm As New MemoryStream(filedata)

                ' Wrapping in a new Bitmap copies the pixels, so the MemoryStream can be closed
                ' below without breaking the displayed image.
                PictureBox1.Image = New System.Drawing.Bitmap(FromStream(stm))
                stm.Close()
                stm.Dispose()

            End If
            ' Empties the DataSet's tables once the image has been extracted.
            dset.Clear()
        End If

    End Sub
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click

        OpenFileDialog1.Filter = "JPG image (*.jpg)|*.jpg"
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            TextBox14.Text = OpenFileDialog1.FileName

        End If

    End Sub
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click

        Dim mob As New mobile

        ' FileMode.Open throws if the path is missing; the whole file is read into memory and
        ' Convert.ToInt32 limits its length to Int32 range.
        Dim fs As New FileStream(TextBox14.Text.Trim, FileMode.Open)
        Dim br As New BinaryReader(fs)

        Dim imageData As Byte() = br.ReadBytes(Convert.ToInt32(fs.Length))
        br.Close()
        fs.Close()
        Dim base64 As String = Convert.ToBase64String(imageData)
        ' GetExtension keeps the leading dot, e.g. ".jpg".
        Dim imgType As String = Path.GetExtension(TextBox14.Text.Trim)

        ' queueEmail gets the base64 image, the TextBox12 text and the extension; the other
        ' arguments are fixed.
        Dim queueResponse As intMessage = mob.queueEmail(1, Nothing, "", base64, TextBox12.Text.Trim, imgType, "")

        MsgBox(queueResponse.message)
    End Sub
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        Dim mob As New mobile

        ' CInt throws on non-numeric TextBox15 text; 3 is passed unchanged.
        MsgBox(mob.sendEmail(CInt(TextBox15.Text.Trim), 3).message)

    End Sub
    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        Dim mob As New mobile
        ' Uses the same device identifier string as Button14, with text-box values and fixed empty
        ' or "0" fields for the rest.
        MsgBox(mob.logSimpleResponseCall(CInt(TextBox16.Text.Trim), "", "50006F0063006B0065007400500043000000-4D534D37585858383737453630383900", "", TextBox20.Text.Trim, TextBox18.Text.Trim, TextBox19.Text.Trim, "", "0", "0", "", {""}, {""}).message)
    End Sub
    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click

        Dim mob As New mobile
        Dim response As boolMessage

        ' The radio buttons choose the prefix, "<INSTRUCTION><RESPONSE>" or
        ' "<INSTRUCTION><MESSAGE>", followed by the TextBox20 text; if neither is checked, nothing
        ' is sent.
        If RadioButton1.Checked = True Then
            response = mob.sendMsgToDevice("50006F0063006B0065007400500043000000-4D534D37585858383737453630383900", "<INSTRUCTION><RESPONSE>" & TextBox20.Text.Trim)
            MsgBox(response.message)
        ElseIf RadioButton2.Checked = True Then

            Dim msgToSend As String = "<INSTRUCTION><MESSAGE>" & TextBox20.Text.Trim

            response = mob.sendMsgToDevice("50006F0063006B0065007400500043000000-4D534D37585858383737453630383900", msgToSend)
            MsgBox(response.message)
        End If

    End Sub
    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click

        If TextBox21.Text.Trim <> "" Then
            Dim mob As New mobile
            ' Shows whatever createLanguageResourceFile returns for the file chosen through
            ' Button16.
            MsgBox(mob.createLanguageResourceFile(TextBox21.Text.Trim))

        Else
            MsgBox("Please select a resource file to update first", MsgBoxStyle.Exclamation, "Missing resource file")
        End If

    End Sub
    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button16.Click

        OpenFileDialog1.Filter = "Resource files (*.res)|*.res|All files (*.*)|*.*"
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            TextBox21.Text = OpenFileDialog1.FileName

        End If

    End Sub
    Private Sub Button17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button17.Click

        ' No Filter is set here, so the dialog keeps whichever filter an earlier handler set last.
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            TextBox23.Text = OpenFileDialog1.FileName
        End If

    End Sub
    Private Sub Button18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button18.Click

        Dim mob As New mobile
        ' The return value of createUpdateFile is not used.
        mob.createUpdateFile(TextBox23.Text.Trim, "application", 1, Nothing, Nothing)
    End Sub
    Private Sub Button19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button19.Click

        Dim mob As New mobile
        ' Sends a fixed id with a fixed FEEDBACK XML payload and fixed trailing fields.
        MsgBox(mob.fileResponseReport(94740, "<FEEDBACK><ACCESS>NO ACCESS TO BACK</ACCESS><COMMS>none</COMMS><KEYHOLDER>none</KEYHOLDER><PASSWORD>none</PASSWORD><REPORTTEXT>NAP. Slip Number: z513536 " & _
                                "front check due to structure &back perimeter check due to electric fences</REPORTTEXT><REPORTCODE>93</REPORTCODE></FEEDBACK>", "", "0", "0", "12345").message)

    End Sub
    Private Sub Button20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button20.Click
        Dim mob As New mobile

        ' Five fixed fields for the "combinedLogin" insert.
        Dim userData(4) As String
        userData(0) = "001346E604EB010870FF-0AFF01FF2EFF"
        userData(1) = "7"
        userData(2) = "CPTR6"
        userData(3) = "E06"
        userData(4) = "R297"

        MsgBox(mob.insertValues("combinedLogin", userData).message)
    End Sub
    Private Sub Button21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button21.Click
        Dim mob As New mobile
        ' Same three login inputs as Button1, but only the message is shown and no user file is
        ' saved.
        MsgBox(mob.login_new_1(TextBox1.Text.Trim, TextBox2.Text.Trim, TextBox22.Text.Trim).loginMessage)


    End Sub
    Private Sub Button22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button22.Click

        Dim mob As New mobile
        ' getDeviceUpdate returns a string array, which Join shows one entry per line.
        MsgBox(Join(mob.getDeviceUpdate("001346E604EB010886FF-0AFF01FF9AFF"), vbNewLine))

    End Sub
    Private Sub Button23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button23.Click
        ' TextBox9 is the path chosen through Button8's save dialog.
        If TextBox9.Text.Trim <> "" Then
            Dim mob As New mobile
            MsgBox(mob.createResourceFileFromDatabase(TextBox9.Text.Trim))
        Else
            MsgBox("Please select a file to create")
        End If

    End Sub
End Class
