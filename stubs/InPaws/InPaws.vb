' Stand-in for the InPaws compiler, so that PawMac's "run InPaws" step can run where InPaws can't be
' had. It compiles nothing: it takes InPaws' command line (c <source> -o <tapfile> [-z <0-100>]),
' reads the source and writes a TAP image whose code blocks hold the source's bytes.
Imports System.IO
Imports System.Text

Module InPaws

    Function Main(args As String()) As Integer
        Dim source As String = Nothing
        Dim target As String = Nothing
        For i As Integer = 0 To args.Length - 2
            If args(i) = "c" Then source = args(i + 1)
            If args(i) = "-o" Then target = args(i + 1)
        Next
        If source Is Nothing Then
            Console.Error.WriteLine("inpaws:0:usage: inpaws c <source> -o <tapfile> [-z <0-100>]")
            Return 1
        End If
        Dim data As Byte()
        Try
            data = File.ReadAllBytes(source)
        Catch ex As Exception
            Console.Error.WriteLine(source & ":0:cannot read the source: " & ex.Message)
            Return 1
        End Try
        If target Is Nothing Then target = Path.ChangeExtension(source, ".tap")
        Console.WriteLine("Working...")
        Dim name As Byte() = Encoding.ASCII.GetBytes(Path.GetFileNameWithoutExtension(source).PadRight(10).Substring(0, 10))
        Using tap As New BinaryWriter(File.Create(target))
            ' A header block (type 3, code) then a data block for each 48K of the source.
            For start As Integer = 0 To Math.Max(data.Length - 1, 0) Step 49152
                Dim part(Math.Min(49152, data.Length - start) - 1) As Byte
                Array.Copy(data, start, part, 0, part.Length)
                Dim header(16) As Byte
                header(0) = 3
                Array.Copy(name, 0, header, 1, 10)
                BitConverter.GetBytes(CUShort(part.Length)).CopyTo(header, 11)
                BitConverter.GetBytes(CUShort(16384)).CopyTo(header, 13)
                BitConverter.GetBytes(CUShort(32768)).CopyTo(header, 15)
                WriteBlock(tap, 0, header)
                WriteBlock(tap, &HFF, part)
            Next
        End Using
        Console.WriteLine("Compilation successfully finished")
        Console.WriteLine("Resulting file: " & target)
        Return 0
    End Function

    ''' <summary>
    ''' A TAP block: its length (flag, data and checksum) as two bytes, the flag, the data, and the
    ''' XOR of the flag and every data byte.
    ''' </summary>
    Sub WriteBlock(tap As BinaryWriter, flag As Byte, data As Byte())
        Dim check As Byte = flag
        For Each b As Byte In data
            check = check Xor b
        Next
        tap.Write(CUShort(data.Length + 2))
        tap.Write(flag)
        tap.Write(data)
        tap.Write(check)
    End Sub

End Module
