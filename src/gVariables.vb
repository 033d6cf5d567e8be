Imports System.Windows.Forms
Imports EnvDTE
Imports System.Data
Imports System.Data.Odbc
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports System.Collections
Imports System.Reflection

Module gVariables

  Public ContentsCaption As String = "CodeLib Contents"
  Public ViewerCaption As String = "CodeLib Item Viewer"
  Public SearchCaption As String = "CodeLib Search Results"

  Public ContentsWindow As EnvDTE.Window
  Public ViewerWindow As EnvDTE.Window
  Public SearchWindow As EnvDTE.Window
  Public applicationObject As EnvDTE._DTE
  Public addInInstance As EnvDTE.AddIn
  Public _CodeLibMySQLVS As CodeLibMySQLVS
  Public fileLVI As ListViewItem
  Public curTabPage As ChildPage
  Public collTabPages As Collection
  Public Caption As String

  Public rootSortColumn As New Hashtable
  Public _Syntax() As String

  Public objDOC As New XmlDocument
  Public objNode As XmlNode
  Public objNodeList As XmlNodeList
  Public objElement As XmlElement
  Public objAttr As XmlAttribute

  Public OdbcConn As OdbcConnection
  Public OdbcComm As OdbcCommand
  Public OdbcReader As OdbcDataReader

  Public xmlPath As String = _
    Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location) & "\CodeLib.xml"
  Public strMDB As String = "" 'path\mdbFileName.mdb
  Public ProfileName As String
  Public strProvider As String
  Public AppName As String = "fishCodeLib"
  Public AppTitle As String = "Code Library for VS.NET (MySQL)"
  Public Const scrollBarWidth As Integer = 21
  Public isProcessing As Boolean = False

  'database related
  Enum Permit
    ReadWrite = 1
    Disabled = 2
    ChangePW = 4
    Admin = 8
  End Enum

  Public Const BeginNodeTag As Integer = 0
  Public Const EndNodeTag As Integer = 99999999
  Public ReadWrite As Boolean

  Public lUsername As String = ""
  Public lPassword As String = ""
  Public lRights As Integer
  Public AppKey As String = ""

#Region " Encryption related "
  '  escape string for SQL
  Public Function EncodeToSQL(ByVal sIn As String) As String
    Dim s As String
    Dim STerms() As Byte
    Dim sOut() As Byte

    Dim intTemp As Integer ' used to temporary store a int value
    Dim idx As Integer

    ' loops through the input and doubles each backslash,
    ' then doubles each single quote

    ' for extra information on changing special characters see this
    ' msdn article:
    ' http://msdn.microsoft.com/library/default.asp?url=/library/en-us/
    'vsent7/html/vxconChangingspecialcharacters.asp


    s = sIn
    Select Case s
      Case "" : Return ""
      Case Else : STerms = System.Text.Encoding.Default.GetBytes(s)
    End Select

    ReDim sOut(STerms.Length * 2 - 1)
    'now we find the '\' characters and double them
    For idx = 0 To STerms.Length - 1
      If (STerms(idx) = Asc("\")) Then
        sOut(intTemp) = STerms(idx)
        intTemp = intTemp + 1
      End If
      sOut(intTemp) = STerms(idx)
      intTemp = intTemp + 1
    Next idx
    If (intTemp <> sOut.Length) Then
      ReDim Preserve sOut(intTemp - 1)
    End If
    Return (System.Text.Encoding.Default.GetString(sOut).Replace(ControlChars.NullChar, "")).Replace("'", "''")
  End Function

  '  encrypt string
  Public Function EncryptString(ByVal str As String, ByVal pk As String) As String
    'Add extra characters to the key to make the word
    'at least 32 characters
    Do While Len(pk) < 32
      pk &= Strings.StrDup(32 - Len(pk), "X")
    Loop

    'Make sure the word is less than 32 characters
    If Len(pk) > 32 Then
      pk = Strings.Left(pk, 32)
    End If

    'Encrypt plain text to an array of bytes:
    'Construct a Rijndael encryption object 
    Dim objRijndael As New RijndaelManaged

    'Convert key and word to byte arrays of ASCII characters:
    Dim Key() As Byte = _
      Encoding.ASCII.GetBytes(pk.ToCharArray)

    'Escape the text and convert it to a byte array of UTF-8 characters
    str = EncodeToSQL(str)

    Dim Word() As Byte = _
      Encoding.UTF8.GetBytes(str.ToCharArray)

    '--Use the ASCII characters to initialize the
    'Rijndael IV array:
    Dim IV() As Byte = {121, 241, 10, 1, 132, 74, 11, 39, _
       255, 91, 45, 78, 14, 211, 22, 62}

    'Create an encryptor object based on the key and IV
    Dim Transform As ICryptoTransform = _
      objRijndael.CreateEncryptor(Key, IV)

    'Create a MemoryStream object that will contain 
    'the encrypted data
    Dim objMemStream As New MemoryStream

    'Create a CryptoStream and pass it the encryptor object, 
    'the MemoryStream object to write to, and a 
    'CryptoStreamMode specifying that it writes data
    Dim objCryptStream As New _
      CryptoStream(objMemStream, Transform, _
        CryptoStreamMode.Write)
    Dim output() As Byte
    Try
      'write data to the CryptoStream by calling its Write method
      objCryptStream.Write(Word, 0, _
        Word.Length)

      objCryptStream.FlushFinalBlock()

      'Convert the encrypted data to base 64 string
      output = objMemStream.ToArray
    Catch oErr As Exception
      MessageBox.Show(oErr.Message)
    Finally
      objMemStream.Close()
      objCryptStream.Close()
    End Try

    Return Convert.ToBase64String(output)
  End Function

  '  decrypt string
  Public Function DecryptString(ByVal str As String, ByVal pk As String) As String
    Dim decrString() As Byte

    'Convert base 64 string
    decrString = Convert.FromBase64String(str)

    'Repeatedly add extra characters to the key to 
    'make the word at least 32 characters
    Do While Len(pk) < 32
      pk &= Strings.StrDup(32 - Len(pk), "X")
    Loop

    Do While Len(pk) > 32
      pk = Strings.Left(pk, 32)
    Loop

    'Decrypt encrypted data to plain text:
    'Use the ASCII characters to initialize the IV array:
    Dim IV() As Byte = {121, 241, 10, 1, 132, 74, 11, 39, _
        255, 91, 45, 78, 14, 211, 22, 62}

    'Convert key and word to byte arrays of ASCII characters:
    Dim Key() As Byte = Encoding.ASCII.GetBytes(pk.ToCharArray)

    'Construct a Rijndael decryption object: 
    Dim objRijndael As New RijndaelManaged

    'Construct the string to contain the decrypted data:
    Dim DecryptedText As String = String.Empty

    'Initialize an array to contain the decrypted data:
    Dim output() As Byte = New Byte(decrString.Length) {}

    'Construct a MemoryStream object to contain the 
    'encrypted data to be decrypted
    Dim objMemStream As New MemoryStream(decrString)

    'Get the decryption key based on the ASCII keys
    Dim Transform As ICryptoTransform = objRijndael.CreateDecryptor(Key, IV)

    'Construct a CryptoStream object to facilitate decryption:
    '(Pass it the MemoryStream object to be decrypted, 
    'the decryptor object, and a CryptoStreamMode)
    Dim objCryptStream As CryptoStream

    'Decrypt the data by calling the reader's Read method:
    Try
      objCryptStream = New CryptoStream(objMemStream, Transform, CryptoStreamMode.Read)

      objCryptStream.Read(output, 0, output.Length)
    Catch oErr As Exception
      MessageBox.Show(oErr.Message)
    Finally
      objMemStream.Close()
      objCryptStream.Close()
    End Try

    'Convert to decrypted bytes to string (in UTF-8):
    DecryptedText = Encoding.UTF8.GetString(output)

    'Undo the escaping that EncryptString did
    Return StripNulls(DecryptedText).Replace("''", "'").Replace("\\", "\")
  End Function

  ' strip null characters
  Public Function StripNulls(ByVal str As String) As String
    Dim NullLoc As Integer

    Dim HandleResult As String

    HandleResult = str

    NullLoc = 1
    'Find the nulls and remove them
    Do While NullLoc > 0 And NullLoc <= HandleResult.Length
      NullLoc = InStr(NullLoc, str, vbNullChar)
      If NullLoc > 0 Then
        HandleResult = Left(HandleResult, NullLoc - 1) & Right(HandleResult, Len(HandleResult) - NullLoc)
      End If
    Loop
    StripNulls = HandleResult
  End Function

#End Region
End Module
