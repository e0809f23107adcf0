' Converts strings to and from gzip-compressed base-64 text, starts external files, and reads and
' writes pikets as binary records. LoadAsPnt calls LoadPnt on one BinaryReader until a record
' can't be read and appends each piket to psm_Vars.mggtPiketsAll. WritePnt writes the same field
' order, so the writer's withH2 and ID choices must match the reader's flags.
Imports System.IO
Imports System.IO.Compression
Imports System.Text

Public Class psm_IO

    Private k As Integer = 0

    Public Shared Function GZipCompress(s As String, mode As CompressionMode, encoding As Encoding) As String
        ' A generic method that compresses or decompresses a string
        ' Pass in the string for mode CompressionMode.Compress
        ' Pass in the base-64 string representing a compressed string
        ' for mode CompressionMode.Decompress.
        If mode = CompressionMode.Compress Then
            Dim ms As New MemoryStream()
            Dim gzip As New GZipStream(ms, mode)
            Dim binary As New MemoryStream(encoding.GetBytes(s))
            binary.CopyTo(gzip)
            ' Closing the GZipStream flushes the remaining compressed data and the gzip footer
            ' into ms before ToArray; without it the output would be truncated.
            gzip.Close()
            Return Convert.ToBase64String(ms.ToArray())
        Else
            Dim ms As New MemoryStream()
            ' Expects base-64 text produced by the Compress branch, and the same encoding must be
            ' passed to get the original string back.
            Dim binary As New MemoryStream(Convert.FromBase64String(s))
            Dim gzip As New GZipStream(binary, mode)
            gzip.CopyTo(ms)
            Return encoding.GetString(ms.ToArray())
        End If
    End Function

    Shared Sub PDF_OPEN(ByVal f As String)
        ' Wait is True, so the call blocks until the started program exits.
        Shell(f, AppWinStyle.NormalFocus, True)
    End Sub

    Shared Sub LoadAsPnt(FileName As String, ByVal k As Integer)
        Dim fs As IO.FileStream
        Try
            fs = New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read)
        Catch ex As Exception
            psm_function_system.psm_Msg_Box("Не могу открыть файл с отметками " & FileName, MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End Try
        Dim br As IO.BinaryReader
        br = New IO.BinaryReader(fs)
        ' Ends when LoadPnt returns Nothing, which covers both end of file and a damaged or
        ' partial last record.
        While True
            Dim p As psm_Kernel.piket
            p = LoadPnt(br, True, True, k)
            If p Is Nothing Then Exit While

            psm_Vars.mggtPiketsAll.Add(p)

        End While
        fs.Close()
    End Sub

    ''' <summary>
    ''' Record layout is x, y and h1 as doubles, then h2 if withH2, then, if withID, an Int32 byte
    ''' count followed by that many bytes.
    ''' </summary>
    Shared Function LoadPnt(ByVal br As IO.BinaryReader, ByVal withH2 As Boolean, ByVal withID As Boolean,
                            ByVal k As Integer) As psm_Kernel.piket
        Try
            Dim x, y, h1, h2 As Double
            x = br.ReadDouble
            y = br.ReadDouble
            h1 = br.ReadDouble
            ' Double.MinValue marks a missing second height, the same value WritePnt writes when a
            ' height can't be read.
            h2 = Double.MinValue
            If withH2 Then h2 = br.ReadDouble

            Dim s As String
            s = ""
            Dim lb As Integer
            If withID Then
                lb = br.ReadInt32
                Dim b() As Byte
                b = br.ReadBytes(lb)
                ' Each byte becomes one character through Chr, using the system code page.
                For i As Integer = 0 To lb - 1
                    s += Chr(b(i))
                Next
            End If

            Dim p As psm_Kernel.piket
            p = Nothing
            If withH2 Then
                p = New psm_Kernel.piket(x, y, New psm_Kernel.descrH(h1, "не определен"), New psm_Kernel.descrH(h2, "не определен"), Nothing, Nothing, "")
            Else
                p = New psm_Kernel.piket(x, y, New psm_Kernel.descrH(h1, "не определен"), Nothing, Nothing, Nothing, "")
            End If
            p.ID = s

            Return p

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Shared Sub WritePnt(ByVal BR As BinaryWriter, ByVal p As psm_Kernel.piket, ByVal withH2 As Boolean, ByVal WithID As String, ByVal withTrgOnly As Boolean)
        BR.Write(p.x)
        BR.Write(p.y)
        Try
            ' Reading H of a missing H1 throws, so Double.MinValue is written instead and the
            ' record keeps its layout.
            BR.Write(p.H1.H)
        Catch ex As Exception
            BR.Write(Double.MinValue)
        End Try
        If withH2 Then
            Try
                BR.Write(p.H2.H)
            Catch ex As Exception
                BR.Write(Double.MinValue)
            End Try
        End If
        Try
            If withTrgOnly Then
                ' With withTrgOnly set and WithID = "-1", no ID field is written, so such records
                ' must be read with withID False.
                If WithID <> "-1" Then
                    BR.Write(p.ID_trg.Length)
                    Dim b() As Byte = System.Text.Encoding.Default.GetBytes(p.ID_trg)
                    BR.Write(b)
                End If
            Else
                ' The count written is the string's character length, which LoadPnt reads back as
                ' the number of bytes.
                BR.Write(WithID.Length)
                Dim bt() As Byte = System.Text.Encoding.Default.GetBytes(WithID)
                BR.Write(bt)
            End If

        Catch ex As Exception

        End Try
    End Sub

End Class
