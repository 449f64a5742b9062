''' <summary>
''' Encrypts a DataSet's XML, schema included, into a file with Rijndael and decrypts such a file
''' back into a DataSet. A factory hands out the handler behind the ICrypto interface. EncryptXML
''' and DecryptXML share the _key and _iv fields, so a file can only be read back with the same pair
''' it was written with. FillDataSet wraps DecryptXML and then turns constraint checking back on for
''' the loaded data.
''' </summary>
Public Class CryptoFactory
  Public Function MakeCryptographer() As ICrypto
    Return New xmlHandler
  End Function
End Class

'DataSet interface for the crypto code
Public Interface ICrypto
  Function BlockSize() As Integer
  Function KeySize() As Integer
  Function EncryptXML(ByVal dSet As System.Data.DataSet, ByVal xmlFile As String) As Boolean
  Function DecryptXML(ByVal fileName As String) As System.Data.DataSet

End Interface

Public Class xmlHandler
  Implements ICrypto

  ''' <summary>
  ''' 24-byte (192-bit) key used for both encryption and decryption; changing it makes every file
  ''' written earlier unreadable.
  ''' </summary>
  Private _key As Byte() = New Byte() {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
  ''' <summary>
  ''' 16-byte IV, matching Rijndael's default 128-bit block, reused for every file.
  ''' </summary>
  Private _iv As Byte() = New Byte() {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}

  Public Function FillDataSet(ByVal docFile As String) As DataSet
    Dim filledDS As New DataSet
    filledDS.EnforceConstraints = False
    Try
      ' The returned DataSet replaces the one created above; if DecryptXML throws, the Finally
      ' block still runs on the empty one.
      filledDS = DecryptXML(docFile)
    Catch ex As Exception
      Throw ex
    Finally
      ' Turning constraints on checks the loaded rows, so this can throw if the decrypted data
      ' breaks a key or relation.
      filledDS.EnforceConstraints = True
    End Try
    Return filledDS
  End Function

  ''' <summary>
  ''' Reports the default of a fresh RijndaelManaged instance, not anything read from _key or _iv.
  ''' </summary>
  Public Function BlockSize() As Integer Implements ICrypto.BlockSize
    Dim rMgr As New System.Security.Cryptography.RijndaelManaged
    Return rMgr.BlockSize
  End Function

  Public Function KeySize() As Integer Implements ICrypto.KeySize
    Dim rMgr As New System.Security.Cryptography.RijndaelManaged
    Return rMgr.KeySize
  End Function

  Public Function DecryptXML(ByVal fileName As String) As System.Data.DataSet Implements ICrypto.DecryptXML
    Try
      Dim myFile As IO.FileInfo = New IO.FileInfo(fileName)
      Dim bytes As Long = myFile.Length
      Dim fsIN As IO.FileStream = _
           New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read)
      Dim brIN As IO.BinaryReader = New IO.BinaryReader(fsIN)
      ' The whole file is read at once; Convert.ToInt32 throws OverflowException for files longer
      ' than Int32.MaxValue bytes.
      Dim encrByte As Byte() = brIN.ReadBytes(Convert.ToInt32(bytes))
      brIN.Close()

      Dim memstreamIN As IO.MemoryStream = _
           New IO.MemoryStream(encrByte, 0, _
           encrByte.Length)
      Dim rijndaelIN As _
           System.Security.Cryptography.RijndaelManaged = _
           New  _
          System.Security.Cryptography.RijndaelManaged
      Dim decryptStream As _
           System.Security.Cryptography.CryptoStream = _
           New System.Security.Cryptography.CryptoStream( _
           memstreamIN, _
           rijndaelIN.CreateDecryptor(Me._key, Me._iv), _
           System.Security.Cryptography.CryptoStreamMode.Read)

      Dim sReader As IO.StreamReader = _
          New IO.StreamReader(decryptStream)

      Dim dsIn As New DataSet
      ' ReadXml pulls bytes through the decryptor as it parses, so a wrong key or a truncated file
      ' surfaces here as an exception.
      dsIn.ReadXml(sReader)
      Return dsIn
    Catch ex As Exception
      logServerError(ex, 6, Nothing)
      Throw ex
    End Try
  End Function

  Public Function EncryptXML(ByVal dSet As System.Data.DataSet, ByVal xmlFile As String) As Boolean Implements ICrypto.EncryptXML
    Try
      Dim mStream As New IO.MemoryStream

      ' WriteSchema embeds the table schema, so ReadXml in DecryptXML can restore column types
      ' instead of plain strings.
      dSet.WriteXml(mStream, XmlWriteMode.WriteSchema)

      Dim mStreamReader As New IO.BinaryReader(mStream)
      Dim byteArr As Byte()
      ReDim byteArr(Convert.ToInt32(mStream.Length))
      Dim plainByte As Byte()
      mStream.Seek(0, IO.SeekOrigin.Begin)
      Dim c As Integer
      ReDim plainByte(CInt(mStream.Length) - 1)
      ' Read copies up to the first 20 bytes and returns how many it got, and the loop resumes at
      ' that index one byte at a time. For a 100-byte stream it copies bytes 0-19, then c runs
      ' from 20 to 99. A stream shorter than 20 bytes is copied whole by Read, and the loop body
      ' never runs.
      For c = mStream.Read(plainByte, 0, 20) To mStream.Length - 1
        plainByte(c) = Convert.ToByte(mStream.ReadByte())
      Next
      mStream.Close()


      Dim mStreamOut As New IO.MemoryStream
      Dim rijndaelOut As _
         System.Security.Cryptography.RijndaelManaged = _
          New Security.Cryptography.RijndaelManaged
      Dim cryptoStreamOut As _
             Security.Cryptography.CryptoStream = _
             New Security.Cryptography.CryptoStream( _
             mStreamOut, _
             rijndaelOut.CreateEncryptor(Me._key, Me._iv), _
             Security.Cryptography.CryptoStreamMode.Write)

      cryptoStreamOut.Write(plainByte, 0, plainByte.Length)
      ' FlushFinalBlock pads and writes the last block; without it the tail stays buffered and the
      ' file would not decrypt.
      cryptoStreamOut.FlushFinalBlock()

      ' FileMode.Create overwrites any existing file with that name.
      Dim fsOut As New IO.FileStream(xmlFile, IO.FileMode.Create)
      mStreamOut.WriteTo(fsOut)
      fsOut.Close()
      fsOut.Dispose()
      mStreamOut.Close()
      ' True is the only value ever returned: failures are logged and rethrown rather than
      ' reported as False.
      Return True
    Catch ex As Exception
      logServerError(ex, 7, Nothing)
      Throw ex
    End Try


  End Function
End Class

'String encryption with the same Rijndael key and IV as xmlHandler, returned as Base64
Public Class encryption
  Public Function encryptString(ByVal plainText As String) As String
    Dim rijndael As New System.Security.Cryptography.RijndaelManaged
    Dim plainBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(plainText)
    ' New Byte(23) is 24 bytes and New Byte(15) is 16, the sizes of xmlHandler's fields.
    ' TransformFinalBlock encrypts and pads the whole input in one call.
    Dim encryptor As System.Security.Cryptography.ICryptoTransform = rijndael.CreateEncryptor(New Byte(23) {}, New Byte(15) {})
    Return Convert.ToBase64String(encryptor.TransformFinalBlock(plainBytes, 0, plainBytes.Length))
  End Function
End Class
