' Holds a SHA-256 digest of a file's bytes so the file can later be checked for change. The digest
' is stored in XML either as a hexadecimal hash element or as a Base64 hash attribute. Generate
' and ReadLimlFile both yield Nothing on failure.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml
Imports System.Xml.XPath

Public Class FileHash
    Private ReadOnly Hash() As Byte

    Private Sub New(hashBytes() As Byte)
        ' Cloning means later changes to the caller's array cannot alter the stored hash.
        Hash = CType(hashBytes.Clone, Byte())
    End Sub

    Public Function DeepCopy() As FileHash
        Return New FileHash(Hash)
    End Function

    Public Shared Function Generate(fileName As String) As FileHash
        Try
            Dim bytes() As Byte
            ' FileShare.ReadWrite allows reading while another process has the file open for
            ' writing; any exception, including CInt overflowing on a very large file, yields
            ' Nothing.
            Using stream As FileStream = File.Open(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using reader As New BinaryReader(stream)
                    bytes = reader.ReadBytes(CInt(stream.Length))
                End Using
            End Using
            Using sha As SHA256 = SHA256.Create()
                Return New FileHash(sha.ComputeHash(bytes))
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function Compare(otherHash As FileHash) As Boolean
        Dim same As Boolean = False
        ' Only a 32-byte other hash, the SHA-256 length, can match; every byte is compared without
        ' stopping early.
        If otherHash IsNot Nothing AndAlso otherHash.Hash.Length = 32 Then
            same = True
            For i = 0 To otherHash.Hash.GetUpperBound(0)
                If otherHash.Hash(i) <> Hash(i) Then
                    same = False
                End If
            Next
        End If
        Return same
    End Function

    Public Shared Function ReadLimlFile(xpiter As XPathNodeIterator) As FileHash
        Dim result As FileHash = Nothing
        If xpiter.Current.MoveToChild("hash", "") Then
            Try
                result = New FileHash(CommonUtilities.FromHexString(xpiter.Current.Value))
            Catch ex As Exception
            End Try
            ' Moving back to the parent returns the navigator to where the caller had it.
            xpiter.Current.MoveToParent()
        End If
        Return result
    End Function

    Public Sub WriteLimlFile(writer As XmlWriter)
        writer.WriteStartElement("hash")
        writer.WriteValue(CommonUtilities.ToHexString(Hash))
        writer.WriteEndElement()
    End Sub

    Public Sub WriteLimlFilev24(writer As XmlWriter)
        writer.WriteAttributeString("hash", "", Convert.ToBase64String(Hash))
    End Sub
End Class
