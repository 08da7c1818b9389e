Imports System.Configuration
Imports System.Data
Imports System.Security.Cryptography
Imports System.Text

Namespace Passwordstate

    Public Module Crypto

        ''' <summary>
        ''' Decrypts a stored password: the first 16 bytes are the IV, the rest AES-256-CBC ciphertext (PKCS7 padding) of
        ''' the UTF-8 text, under the SHA-256 hash of the UTF-8 EncryptionKey appSetting. No bytes give "".
        ''' </summary>
        Public Function AES_Decrypt(ByVal Bytes As Byte()) As String

            If Bytes Is Nothing OrElse Bytes.Length = 0 Then Return ""

            Dim IV(15) As Byte
            Array.Copy(Bytes, IV, 16)

            Using Hash As SHA256 = SHA256.Create(), Cipher As Aes = Aes.Create()
                Cipher.Key = Hash.ComputeHash(Encoding.UTF8.GetBytes(ConfigurationManager.AppSettings("EncryptionKey")))
                Cipher.IV = IV
                Using Decryptor As ICryptoTransform = Cipher.CreateDecryptor()
                    Return Encoding.UTF8.GetString(Decryptor.TransformFinalBlock(Bytes, 16, Bytes.Length - 16))
                End Using
            End Using

        End Function

        ''' <summary>
        ''' A binary column's value, or no bytes for a database NULL.
        ''' </summary>
        Public Function CheckNullByte(ByVal Value As Object) As Byte()

            If Value Is Nothing OrElse IsDBNull(Value) Then Return New Byte() {}
            Return CType(Value, Byte())

        End Function

        ''' <summary>
        ''' The privileged account's UserName and Password (decrypted when DecryptPassword is True, else "").
        ''' UserName is not used to filter here.
        ''' </summary>
        Public Function QueryPrivilegedAccount(ByVal PrivilegedAccountID As String, ByVal UserName As String, ByVal DecryptPassword As Boolean) As DataTable

            Dim DataTable As New DataTable
            DataTable.Columns.Add("PrivilegedAccountID")
            DataTable.Columns.Add("UserName")
            DataTable.Columns.Add("Password")

            Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                myConnection.Open()

                Dim myCommand As New OleDbCommand("SELECT PrivilegedAccountID, UserName, Password FROM [PrivilegedAccounts] WHERE (PrivilegedAccountID = ?)", myConnection)
                myCommand.Parameters.AddWithValue("PrivilegedAccountID", PrivilegedAccountID)

                Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
                While myReader.Read()
                    DataTable.Rows.Add(myReader("PrivilegedAccountID").ToString, myReader("UserName").ToString, If(DecryptPassword, AES_Decrypt(CheckNullByte(myReader("Password"))), ""))
                End While

                myReader.Dispose()
                myCommand.Dispose()

            End Using

            Return DataTable

        End Function

    End Module

End Namespace
