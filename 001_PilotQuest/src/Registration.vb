''' <summary>
''' Collects a licensee name and a four-part hexadecimal activation key, checks it and stores it.
''' Load draws the captions onto the background image, the key boxes hand focus along as each one
''' fills, and the on-screen keyboard appears while a text box has focus. Register runs
''' ValidateSerialFormat, then requires every field, then asks mdev.VS to accept the key, and only
''' after that calls WriteInfo, which reads mdev.expDate and records a day count from DateDiff. The
''' dialog ends with DialogResult OK on success or Cancel from the cancel button.
''' </summary>
Public Class Registration

  ''' <summary>
  ''' Valid only during Load: it wraps the background image and is disposed once the captions are
  ''' passed to it.
  ''' </summary>
  Private g As Graphics
  ''' <summary>
  ''' Created in Load and used by Register and WriteInfo; WriteInfo reads expDate, so it must run
  ''' after VS has been called.
  ''' </summary>
  Public mdev As Settings.Device

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

    p1box.Size = New Size(32, 17)
    p2box.Size = New Size(32, 17)
    p3box.Size = New Size(32, 17)
    p4box.Size = New Size(32, 17)
    LicenseeBox.Size = New Size(149, 17)
    Me.Text = AppHeaderName
  End Sub

  Private Sub Registration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    mdev = New Settings.Device
    Load_Background()
    ' If the background file was missing, PictureBox1.Image is whatever the designer left there.
    g = Graphics.FromImage(PictureBox1.Image)
    Dim TempLable As CustomLabel
    TempLable = New CustomLabel("Licensee:", New Font("Tahoma", 8, FontStyle.Regular), Color.Black, New Point(188, 90), g)
    TempLable = New CustomLabel("Serial number:", New Font("Tahoma", 8, FontStyle.Regular), Color.Black, New Point(164, 132), g)
    TempLable = New CustomLabel("-", New Font("Tahoma", 9, FontStyle.Regular), Color.Black, New Point(117, 150), g)
    TempLable = New CustomLabel("-", New Font("Tahoma", 9, FontStyle.Regular), Color.Black, New Point(156, 150), g)
    TempLable = New CustomLabel("-", New Font("Tahoma", 9, FontStyle.Regular), Color.Black, New Point(195, 150), g)
    ' Every CustomLabel gets g before this point, so none of them may use it afterwards.
    g.Dispose()
    Me.Refresh()
  End Sub

  Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click
    Dim SerialNumber As String
    If (ValidateSerialFormat() = False) Then
      MessageBox.Show("Invalid activation key format!", AppHeaderName)
      Exit Sub
    End If

    ' A passed format check already guarantees four characters in each key box, so in practice
    ' this branch catches an empty licensee name.
    If (LicenseeBox.Text <> "" And p1box.Text <> "" And p2box.Text <> "" And p3box.Text <> "" And p4box.Text <> "") Then
      ' Joins the parts with dashes, for example "1A2B-3C4D-5E6F-7A8B", 19 characters.
      SerialNumber = p1box.Text & "-" & p2box.Text & "-" & p3box.Text & "-" & p4box.Text
      ' A False result from VS is a rejected key; only a key VS accepts stores the data. Every
      ' argument is upper-cased, so "ab12" and "AB12" verify the same way.
      If (mdev.VS(SerialNumber.ToUpper, "PilotQuest".ToUpper, LicenseeBox.Text.ToUpper, "1.0".ToUpper) = False) Then
        'incorrect serial number
        MessageBox.Show("Invalid ActivationKey!", AppHeaderName)
        Exit Sub
      Else
        ' Data is stored only after VS has accepted the key, so expDate has been set by that call.
        WriteInfo(SerialNumber)
        ' 1 is DialogResult.OK, which closes the modal dialog.
        Me.DialogResult = 1
      End If
    Else
      MessageBox.Show("Please enter all the registration data!", AppHeaderName)
      Exit Sub
    End If
  End Sub

  Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    ' 2 is DialogResult.Cancel.
    Me.DialogResult = 2
  End Sub

  Private Sub Load_Background()
    Dim tempImage As Image
    Dim sImagePath As String

    sImagePath = strBaseAImgPath & "PQReg.jpg"

    ' When the image file is absent, the picture box keeps its designer size and image.
    If (System.IO.File.Exists(sImagePath)) Then
      PictureBox1.Image = New Bitmap(IO.Path.GetFullPath(sImagePath))
      PictureBox1.Size = New Size(240, 300)
    End If
  End Sub

  Private Function ValidateSerialFormat() As Boolean
    ' Each box must hold exactly four characters; an empty or partly filled box fails here.
    If ((p1box.Text.Length <> 4) Or (p2box.Text.Length <> 4) Or (p3box.Text.Length <> 4) Or (p4box.Text.Length <> 4)) Then
      Return (False)

    End If

    ' Accepts hex digits of either case, so "1a2B" passes while "12G4" fails at "G".
    Dim MatchChars As Char() = "0123456789ABCDEFabcdef".ToCharArray()
    Dim mystring As String = p1box.Text & p2box.Text & p3box.Text & p4box.Text
    Dim myArray As Object = mystring.ToCharArray()
    For Each ch As Char In myArray
      Dim bContainsChar As Boolean = False
      For Each matchCh As Char In MatchChars
        If (ch = matchCh) Then
          bContainsChar = True
          Exit For
        End If
      Next
      If (Not bContainsChar) Then
        Return (False)
      End If
    Next
    Return (True)

  End Function

  ''' <summary>
  ''' Returns the number of days between the two dates, rounded by Convert.ToInt32, or -1 after
  ''' showing the exception.
  ''' </summary>
  Public Function DateDiff(ByVal startDate As DateTime, ByVal endDate As DateTime) As Integer
      Dim differenceTime As TimeSpan
      Dim differenceDay As Integer = 0

      Try
          ' Calculate the difference - show in days.
          differenceTime = New TimeSpan(endDate.Ticks - startDate.Ticks)

          differenceDay = Convert.ToInt32((differenceTime.TotalDays))
      Catch ex As Exception
          differenceDay = -1
          MessageBox.Show(ex.ToString & ". Diff " & differenceDay.ToString)
      End Try
      Return (differenceDay)
  End Function

  Private Sub WriteInfo(ByVal sn As String)
    Dim intf As New Settings.InterfaceR
    ' expDate is converted with CInt and written to two locations.
    intf.WriteValueCU("Security\\WCE5", "Current3", CInt(mdev.expDate))
    intf.WriteValueLM("Security\\System\\Compatible", "Current2", CInt(mdev.expDate))
    intf.WriteValueLM("SOFTWARE\\ZALRARO CORP\\PQ", "SN", sn)
    intf.WriteValueLM("SOFTWARE\\ZALRARO CORP\\PQ", "Registred", 1)
    ' Both dates fall at midnight, so the total is a whole number of days since 1 January 1970.
    intf.WriteValueLM("Security\\System\\Compatible", "LAT", DateDiff(New DateTime(1970, 1, 1), DateTime.Today))
  End Sub

  Private Sub LicenseeBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles LicenseeBox.GotFocus
    SIP.ShowKeyboard()
  End Sub

#Region "EditBoxKeys"
  Private Sub p1box_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles p1box.TextChanged
    ' Once the fourth character is typed, focus moves on and the next box's text is selected, so
    ' typing replaces it.
    If (p1box.Text.Length = 4) Then
      p2box.Focus()
      p2box.SelectionStart = 0
      p2box.SelectionLength = 4
    End If
  End Sub

  Private Sub p2box_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles p2box.TextChanged
    If (p2box.Text.Length = 4) Then
      p3box.Focus()
      p3box.SelectionStart = 0
      p3box.SelectionLength = 4
    End If
  End Sub

  Private Sub p3box_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles p3box.TextChanged
    If (p3box.Text.Length = 4) Then
      p4box.Focus()
      p4box.SelectionStart = 0
      p4box.SelectionLength = 4
    End If
  End Sub

  Private Sub p4box_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles p4box.TextChanged
    If (p4box.Text.Length = 4) Then
      ' Moving focus to the button also raises p4box.LostFocus, which hides the keyboard.
      btnRegister.Focus()
    End If
  End Sub
#End Region


  Private Sub p1box_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles p1box.GotFocus
    SIP.ShowKeyboard()
  End Sub

  Private Sub p2box_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles p2box.GotFocus
    SIP.ShowKeyboard()
  End Sub

  Private Sub p3box_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles p3box.GotFocus
    SIP.ShowKeyboard()
  End Sub

  Private Sub p4box_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles p4box.GotFocus
    SIP.ShowKeyboard()
  End Sub

  Private Sub p4box_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles p4box.LostFocus
    ' The keyboard is hidden only when the last key box loses focus, not when the other boxes do.
    SIP.HideKeyboard()
  End Sub


End Class
