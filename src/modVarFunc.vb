Option Explicit On

Imports System.Security.Cryptography
Imports System, System.IO, System.Text
Imports System.Windows.Forms

''' <summary>
''' Members of this module are shared program-wide. SaveSettingsEncrypted and LoadSettingsEncrypted
''' depend on each other's exact line order, so a field added to one must be added at the same
''' position in the other.
''' </summary>
Module modVarFunc

    Public answer As String = ""
    Public passToLoad As String = ""

    ''' <summary>
    ''' SaveSettingsEncrypted sets this to False after a successful save; nothing in this module
    ''' sets it to True.
    ''' </summary>
    Public blnSettingsChanged As Boolean = False

    Public strOldFile As String = "settings.dat"
    Public strPathForNewFile As String = "settings.enc"

    ''' <summary>
    ''' LoadSettingsEncrypted fills this from the fourth settings line, which SaveSettingsEncrypted
    ''' writes from txtPass. The loaded value goes here instead of back into txtPass.
    ''' </summary>
    Public strConnectPassword As String = ""

    Public mblnPermissionToSave As Boolean = False

    ''' <summary>
    ''' Toggles the high bit of each character: codes below 128 get 128 added and codes above 128
    ''' get 128 subtracted. So "A" (65) becomes code 193, and code 193 becomes "A" again, which
    ''' means a second pass through Crypt restores the input. Text is ByVal, so the caller's string
    ''' is not changed.
    ''' </summary>
    Public Function Crypt(ByVal Text As String) As String
        Dim w As Integer
        Dim CharNum As String = ""

        For w = 1 To Len(Text)
            If Asc(Mid(Text, w, 1)) < 128 Then
                CharNum = Asc(Mid(Text, w, 1)) + 128
            ElseIf Asc(Mid(Text, w, 1)) > 128 Then
                CharNum = Asc(Mid(Text, w, 1)) - 128
            End If
            ' The Mid statement replaces the character at the current position in place, keeping
            ' the string's length.
            Mid(Text, w, 1) = Chr(CharNum)
        Next

        Return Text
    End Function

    ''' <summary>
    ''' Writes one Base64 line per value, each encrypted separately with the same password.
    ''' FileMode.Create replaces any existing file. The layout is: version, ten connection fields,
    ''' tunnel count, seven lines per tunnel, then seven option flags.
    ''' </summary>
    Public Sub SaveSettingsEncrypted(ByVal strNewPassword As String, ByVal strPathForFile As String)
        Try
            Dim fsNewFile As New System.IO.FileStream(strPathForFile, IO.FileMode.Create)
            Dim strWriteStream As New System.IO.StreamWriter(fsNewFile)
            Dim intTunnelList As Integer

            ' The first line holds "Major.Minor". LoadSettingsEncrypted decrypts it only to detect
            ' a wrong password and otherwise ignores the value.
            strWriteStream.WriteLine(EncryptString128Bit(My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor, strNewPassword))

            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.txtConnectionName.Text, strNewPassword))
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.txtHost.Text, strNewPassword))
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.txtUser.Text, strNewPassword))
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.txtPass.Text, strNewPassword))
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.txtPort.Text, strNewPassword))
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.txtSOCKSPort.Text, strNewPassword))
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.txtFromPort.Text, strNewPassword))
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.txtLocalIP.Text, strNewPassword))
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.txtToPort.Text, strNewPassword))
            ' Checked is a Boolean passed where a String is expected, so the line stores "True" or
            ' "False", which the load converts back to Boolean.
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.cbRedirection.Checked, strNewPassword))

            ' The count is written before the tunnel rows so the load knows how many seven-line
            ' groups to read. With zero tunnels, no rows follow and the flags come next; with 2
            ' tunnels, 14 lines sit between the count and the flags.
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.lvList.Items.Count, strNewPassword))
            If EasyTunnel.frmMain.lvList.Items.Count > 0 Then
                For intTunnelList = 0 To EasyTunnel.frmMain.lvList.Items.Count - 1
                    ' Per tunnel the lines are: item text, SubItems 1 and 2, the Tag of SubItem 2,
                    ' a fixed column 3 value, then SubItem 4 and its Tag. SubItem 3 of the list is
                    ' not read here.
                    strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.lvList.Items.Item(intTunnelList).Text, strNewPassword))
                    strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.lvList.Items.Item(intTunnelList).SubItems.Item(1).Text, strNewPassword))
                    strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.lvList.Items.Item(intTunnelList).SubItems.Item(2).Text, strNewPassword))
                    strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.lvList.Items.Item(intTunnelList).SubItems.Item(2).Tag, strNewPassword))
                    ' Column 3 is always stored as "No", so after a load every tunnel shows "No"
                    ' in that column whatever it showed before saving.
                    strWriteStream.WriteLine(EncryptString128Bit("No", strNewPassword))
                    strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.lvList.Items.Item(intTunnelList).SubItems.Item(4).Text, strNewPassword))
                    strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.lvList.Items.Item(intTunnelList).SubItems.Item(4).Tag, strNewPassword))
                Next
            End If

            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.cbMinimize.Checked, strNewPassword))
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.tsmiCheckUpdates.Checked, strNewPassword))
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.cbConnectAllOnStartup.Checked, strNewPassword))
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.cbPopupFailure.Checked, strNewPassword))
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.cbReconnectOnLost.Checked, strNewPassword))
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.cbStartMinimized.Checked, strNewPassword))
            strWriteStream.WriteLine(EncryptString128Bit(EasyTunnel.frmMain.cbPopupSuccess.Checked, strNewPassword))

            ' The writer is closed first so its buffered text is flushed into the FileStream
            ' before the stream itself is closed.
            strWriteStream.Close()
            fsNewFile.Close()
            blnSettingsChanged = False
            MessageBox.Show("All saved to " & strPathForFile & " in the programs's folder.", "Save complete", _
            MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch
            ' Any exception in the block lands here, including one raised from
            ' EncryptString128Bit. The settings-changed flag keeps its previous value because it
            ' is only cleared on the success path.
            MessageBox.Show("Error saving file, please help us improve the application by sending us this message : " & _
            vbCrLf & Err.Number & " - " & Err.Description, "EasyTunnel Error", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Reads lines in exactly the order SaveSettingsEncrypted writes them and pushes each value
    ''' into frmMain. The FileStream is opened before the Try, so a missing or locked file raises to
    ''' the caller instead of showing the error box.
    ''' </summary>
    Public Sub LoadSettingsEncrypted(ByVal strPassword As String, ByVal strFilePath As String)

        Dim fsSettingsFile As New System.IO.FileStream(strFilePath, System.IO.FileMode.Open)
        Dim strReadTextStream As New System.IO.StreamReader(fsSettingsFile)

        Try
            Dim intTunnelCount As Integer
            Dim intTunnelList As Integer

            ' A wrong password is detected only on this first line: DecryptString128Bit returns
            ' the marker "wrongPass", and End then terminates the whole application at once.
            Dim strVersion As String = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            If strVersion = "wrongPass" Then
                MessageBox.Show("Error decrypting file with the specified password.", "EasyTunnel", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

            EasyTunnel.frmMain.txtConnectionName.Text = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            EasyTunnel.frmMain.txtHost.Text = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            EasyTunnel.frmMain.txtUser.Text = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            ' The fourth line is the password saved from txtPass.
            strConnectPassword = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            EasyTunnel.frmMain.txtPort.Text = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            EasyTunnel.frmMain.txtSOCKSPort.Text = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            EasyTunnel.frmMain.txtFromPort.Text = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            EasyTunnel.frmMain.txtLocalIP.Text = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            EasyTunnel.frmMain.txtToPort.Text = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            ' Assigning a String to Checked converts "True" or "False" back to Boolean. Any other
            ' text raises InvalidCastException, which the Catch reports.
            EasyTunnel.frmMain.cbRedirection.Checked = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)

            ' The decrypted count text converts to Integer. Zero skips the loop, and a non-numeric
            ' line raises an exception that the Catch reports.
            intTunnelCount = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)

            If intTunnelCount > 0 Then
                For intTunnelList = 0 To intTunnelCount - 1
                   ' Items.Add creates the row whose text is SubItem 0, and each later
                   ' SubItems.Add appends the next index, so the adds land at 1, 2, 3 and 4 in
                   ' saved order. Items.Item(intTunnelList) assumes the list was empty before
                   ' loading; rows already present would shift which item receives the subitems.
                   EasyTunnel.frmMain.lvList.Items.Add(DecryptString128Bit(strReadTextStream.ReadLine(), strPassword))

                   EasyTunnel.frmMain.lvList.Items.Item(intTunnelList).SubItems.Add(DecryptString128Bit(strReadTextStream.ReadLine(), strPassword))
                   EasyTunnel.frmMain.lvList.Items.Item(intTunnelList).SubItems.Add(DecryptString128Bit(strReadTextStream.ReadLine(), strPassword))

                   ' The Tag is set after SubItem 2 exists and before index 3 is added, matching
                   ' the save order of text then Tag.
                   EasyTunnel.frmMain.lvList.Items.Item(intTunnelList).SubItems.Item(2).Tag = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)

                   ' Reads the fixed "No" value into column 3.
                   EasyTunnel.frmMain.lvList.Items.Item(intTunnelList).SubItems.Add(DecryptString128Bit(strReadTextStream.ReadLine(), strPassword))

                   EasyTunnel.frmMain.lvList.Items.Item(intTunnelList).SubItems.Add(DecryptString128Bit(strReadTextStream.ReadLine(), strPassword))

                   EasyTunnel.frmMain.lvList.Items.Item(intTunnelList).SubItems.Item(4).Tag = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
                Next
            End If

            EasyTunnel.frmMain.cbMinimize.Checked = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            EasyTunnel.frmMain.tsmiCheckUpdates.Checked = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            EasyTunnel.frmMain.cbConnectAllOnStartup.Checked = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            EasyTunnel.frmMain.cbPopupFailure.Checked = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            EasyTunnel.frmMain.cbReconnectOnLost.Checked = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            EasyTunnel.frmMain.cbStartMinimized.Checked = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            EasyTunnel.frmMain.cbPopupSuccess.Checked = DecryptString128Bit(strReadTextStream.ReadLine(), strPassword)
            ' If the file has fewer lines than expected, ReadLine returns Nothing and
            ' Convert.FromBase64String raises. That falls into the Catch with the form already
            ' partly filled.
            strReadTextStream.Close()
            fsSettingsFile.Close()
        Catch
            ' Both streams are closed here as well, because the Close calls on the success path
            ' are skipped once an exception is thrown.
            strReadTextStream.Close()
            fsSettingsFile.Close()
            MessageBox.Show("Error loading file, please help us improve the application by sending us this message : " & _
            vbCrLf & Err.Number & " - " & Err.Description, "EasyTunnel Error", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Encrypts with the RijndaelManaged defaults (128-bit block, CBC, PKCS7 padding) using the
    ''' fixed IV and a key forced to 32 bytes, and returns Base64. Output grows to the next full
    ''' 16-byte block: 5 text bytes give 16 cipher bytes and 24 Base64 characters, while 16 text
    ''' bytes give 32 cipher bytes.
    ''' </summary>
    Public Function EncryptString128Bit(ByVal vstrTextToBeEncrypted As String, _
       ByVal vstrEncryptionKey As String) As String

        'Define byte array to hold initialization vector.  This can be any
        'array of 16 bytes, but should not be transmitted as part of the
        'encrypted string.
        Dim bytIV() As Byte = {121, 241, 10, 10, 132, 74, 11, 39, 255, 91, 45, 78, 14, 211, 22, 63}

        Dim bytClearTextBytes() As Byte
        Dim bytEncryptionKeyBytes() As Byte
        Dim intLength As Integer
        Dim intRemaining As Integer
        Dim objMemoryStream As MemoryStream
        Dim objCryptoStream As CryptoStream
        Dim objRijndaelManaged As RijndaelManaged
        Dim bytEncryptedTextBytes() As Byte

        ' convert the clear text string to a byte array
        objMemoryStream = New MemoryStream()
        ' Nulls are removed before encrypting because DecryptString128Bit strips all nulls from
        ' its output, so only null-free text round-trips unchanged.
        vstrTextToBeEncrypted = StripNullCharacters(vstrTextToBeEncrypted)
        bytClearTextBytes = System.Text.Encoding.UTF8.GetBytes(vstrTextToBeEncrypted.ToCharArray)

        ' if encrypt key is less than 32 characters, pad with extra X chars...
        intLength = Len(vstrEncryptionKey)
        ' Longer keys are cut to their first 32 characters and shorter ones are padded with "X",
        ' so "abc" becomes "abc" followed by 29 X characters. As a result "abc" and "abcXXX" yield
        ' the same key, as do keys that differ only after the 32nd character.
        If intLength >= 32 Then
            vstrEncryptionKey = Left(vstrEncryptionKey, 32)
        Else
            intLength = Len(vstrEncryptionKey)
            intRemaining = 32 - intLength
            vstrEncryptionKey = vstrEncryptionKey & StrDup(intRemaining, "X")
        End If

        ' convert encrypt key to byte array
        bytEncryptionKeyBytes = System.Text.Encoding.UTF8.GetBytes(vstrEncryptionKey.ToCharArray)
        ' Non-ASCII characters take more than one UTF-8 byte, so 32 characters can exceed 32
        ' bytes. ReDim Preserve keeps only the first 32 bytes, giving a 256-bit key.
        ReDim Preserve bytEncryptionKeyBytes(31)

        ' open connection for cryptographic service provider
        objRijndaelManaged = New RijndaelManaged

        ' encrypt the clear text (bytClearTextBytes) using the encryption key (bytEncryptionKeyBytes) and the IV (bytIV)
        Try
            objCryptoStream = New CryptoStream(objMemoryStream, _
                                                objRijndaelManaged.CreateEncryptor(bytEncryptionKeyBytes, bytIV), _
                                                CryptoStreamMode.Write)
            objCryptoStream.Write(bytClearTextBytes, 0, bytClearTextBytes.Length)
            ' FlushFinalBlock writes the padded last block; without it the memory stream would
            ' lack the final block and decryption would fail.
            objCryptoStream.FlushFinalBlock()

            ' create the array of encrypted text bytes -- we must explicitly save
            ' encrypted data first otherwise the GetBuffer method will return extra data
            bytEncryptedTextBytes = objMemoryStream.ToArray()
            objMemoryStream.Close()
            objCryptoStream.Close()
        Catch
            ' After the message, the Nothing array reaches Convert.ToBase64String, which throws
            ' ArgumentNullException to the caller.
            bytEncryptedTextBytes = Nothing
            MessageBox.Show("Please help us improve this application by reporting the following error : " & _
            Err.Description & " - " & Err.Number, "EasyTunnel - Error", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' return encrypted string -- use Base64 to convert the byte array
        ' to a valid ascii string
        Return Convert.ToBase64String(bytEncryptedTextBytes)

    End Function

    ''' <summary>
    ''' Reverses EncryptString128Bit with the same IV and the same 32-character key fitting, so the
    ''' key must be fitted identically on both sides. Input that is not valid Base64 raises from
    ''' FromBase64String outside the Try and goes to the caller.
    ''' </summary>
    Public Function DecryptString128Bit(ByVal vstrStringToBeDecrypted As String, _
        ByVal vstrDecryptionKey As String) As String

        'Define byte array to hold initialization vector.  This can be any
        'array of 16 bytes, but should be the same as that used when
        'encrypting.
        Dim bytIV() As Byte = {121, 241, 10, 10, 132, 74, 11, 39, 255, 91, 45, 78, 14, 211, 22, 63}

        Dim bytDecryptionKeyBytes() As Byte
        Dim bytEncryptedBytes() As Byte
        Dim bytTextBytes() As Byte
        Dim intLength As Integer
        Dim intRemaining As Integer
        Dim objMemoryStream As MemoryStream
        Dim objCryptoStream As CryptoStream
        Dim objRijndaelManaged As RijndaelManaged
        Dim strReturnString As String

        ' initialize return string and  RijndaelManaged class object
        objRijndaelManaged = New RijndaelManaged
        strReturnString = String.Empty

        ' convert input string to a byte array
        bytEncryptedBytes = Convert.FromBase64String(vstrStringToBeDecrypted)

        ' if decrypt key is less than 32 characters, pad w/extra X characters
        intLength = Len(vstrDecryptionKey)
        ' Must match the fitting in EncryptString128Bit exactly, or the derived 32-byte key
        ' differs and decryption fails.
        If intLength >= 32 Then
            vstrDecryptionKey = Left(vstrDecryptionKey, 32)
        Else
            intLength = Len(vstrDecryptionKey)
            intRemaining = 32 - intLength
            vstrDecryptionKey = vstrDecryptionKey & StrDup(intRemaining, "X")
        End If

        ' convert secret key to byte array
        bytDecryptionKeyBytes = System.Text.Encoding.UTF8.GetBytes(vstrDecryptionKey.ToCharArray)
        ReDim Preserve bytDecryptionKeyBytes(31)

        ' create the byte array to temporarily hold decrypted characters
        ReDim bytTextBytes(bytEncryptedBytes.Length)

        'open the connection for decryption using CryptoService class
        'attempt to decrypt string (bytEncryptedBytes) using decryption key (bytDecryptionKeyBytes)
        'and initialization vector (bytIV)
        objMemoryStream = New MemoryStream(bytEncryptedBytes)
        Try
            objCryptoStream = New CryptoStream(objMemoryStream, _
               objRijndaelManaged.CreateDecryptor(bytDecryptionKeyBytes, bytIV), _
               CryptoStreamMode.Read)
            ' The buffer starts zeroed and is one byte longer than the ciphertext, and PKCS7
            ' padding makes the plaintext shorter still. The unfilled bytes therefore stay zero
            ' and become nulls that StripNullCharacters removes: 16 cipher bytes holding 5 text
            ' bytes leave 12 zeros in the 17-byte buffer.
            objCryptoStream.Read(bytTextBytes, 0, bytTextBytes.Length)

            'close the crypto connections
            objMemoryStream.Close()
            objCryptoStream.Close()
        Catch
            ' handle wrong password
            If Err.Number = 5 Then
                ' Returns the marker that LoadSettingsEncrypted compares against on its version
                ' line, instead of any decrypted text.
                Return "wrongPass"
            Else
                ' After this message, execution continues to the final Return, which yields
                ' whatever bytes were decrypted so far, with nulls stripped.
                MessageBox.Show("Error, please help us improve the application by reporting this error : " & Err.Description & Err.Number, "EasyTunnel Error", MessageBoxButtons.OK)
            End If
        End Try

        ' convert the byte array to string and return to the calling routine
        Return StripNullCharacters(System.Text.Encoding.UTF8.GetString(bytTextBytes))
    End Function

    ''' <summary>
    ''' Removes every null character and returns the remaining characters in order. Empty or
    ''' null-free input comes back unchanged.
    ''' </summary>
    Public Function StripNullCharacters(ByVal vstrStringWithNulls As String) As String
        Dim intPosition As Integer
        Dim strStringWithOutNulls As String

        intPosition = 1
        strStringWithOutNulls = vstrStringWithNulls

        Do While intPosition > 0
            ' InStr is 1-based and searches from intPosition. After a removal the search restarts
            ' at the same position, because the next character has shifted into it. For "a", null,
            ' null, "b", position 2 is found twice, giving "ab"; InStr then returns 0 and the loop
            ' ends.
            intPosition = InStr(intPosition, strStringWithOutNulls, vbNullChar)

            If intPosition > 0 Then
                ' Left takes the characters before the null and Right takes the Len minus
                ' intPosition characters after it, so exactly one character is dropped.
                strStringWithOutNulls = Left$(strStringWithOutNulls, intPosition - 1) & _
                    Right$(strStringWithOutNulls, Len(strStringWithOutNulls) - intPosition)
            End If

            ' When the removed null was the last character, as in "ab" plus a null, intPosition is
            ' 3 while the string is now 2 long, so the loop stops without another search.
            If intPosition > strStringWithOutNulls.Length Then
                Exit Do
            End If
        Loop

        Return strStringWithOutNulls
    End Function
End Module
