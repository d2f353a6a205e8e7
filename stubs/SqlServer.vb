' Stand-in for the SQL Server of the invoicing database, for tries and tests on this machine; it is
' not SQL Server. It speaks the part of TDS 7.4 that SqlClient uses to log in and to run frmMain's
' two statements, in a transaction, on an in-memory ConfigDoc table (CodKey, InfoKey, Registo), and
' answers any other statement with a SQL Server error. It prints the table after each change.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Accepts TCP sessions on a loopback port, one thread per session. Each session reads TDS messages
''' whose packets are joined by LerMensagem. It answers prelogin, login, SQL batches, RPC calls and
''' transaction requests. The replies are built in memory and sent as a single packet. Every
''' statement runs through Executar under a lock on the shared ConfigDoc list, so the tests can read
''' that list directly.
''' </summary>
Public Module SqlServer
    ' The rows of ConfigDoc, each {CodKey, InfoKey, Registo}.
    Public ReadOnly ConfigDoc As New List(Of String())

    Public Sub Iniciar(porta As Integer)
        Dim _listener As New TcpListener(IPAddress.Loopback, porta)
        _listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1," & porta)
        Dim _t As New Threading.Thread(Sub()
                                           Do
                                               Dim _c = _listener.AcceptTcpClient()
                                               Dim _s As New Threading.Thread(Sub() Sessao(_c)) With {.IsBackground = True}
                                               _s.Start()
                                           Loop
                                       End Sub) With {.IsBackground = True}
        _t.Start()
    End Sub

    Private Sub Sessao(c As TcpClient)
        Using c
            Dim _s = c.GetStream()
            ' The rows as they stood when this session began its transaction.
            Dim _copia As List(Of String()) = Nothing
            Try
                Do
                    Dim _tipo As Byte
                    Dim _m = LerMensagem(_s, _tipo)
                    Dim _r As New MemoryStream
                    Dim _w As New BinaryWriter(_r)
                    Select Case _tipo
                        Case &H12 ' PRELOGIN: version 15.0.2000, no encryption
                            _w.Write(New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 4, 4, 0, 38, 0, 1, &HFF,
                                                 15, 0, 7, &HD0, 0, 0, 2, 0, 0, 0, 0, 0, 0})
                        ' Every login is accepted without looking at the user or the password,
                        ' unlike SQL Server, which rejects bad credentials.
                        Case &H10 ' LOGIN7: any login; ENVCHANGE to a Latin1_General_CI_AS collation, LOGINACK
                            _w.Write(New Byte() {&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0})
                            Dim _nome = Encoding.Unicode.GetBytes("EldaRix stand-in")
                            _w.Write(CByte(&HAD)) : _w.Write(CUShort(10 + _nome.Length)) : _w.Write(CByte(1))
                            _w.Write(New Byte() {&H74, 0, 0, 4}) : _w.Write(CByte(_nome.Length \ 2)) : _w.Write(_nome)
                            _w.Write(New Byte() {15, 0, 7, &HD0})
                            Done(_w, &HFD, 0, 0)
                        Case &H1 ' SQL batch: ALL_HEADERS, then the text
                            Dim _h = BitConverter.ToInt32(_m, 0)
                            Resposta(_w, Encoding.Unicode.GetString(_m, _h, _m.Length - _h), New Dictionary(Of String, String), False)
                        Case &H3 ' RPC: sp_executesql with nvarchar parameters
                            Rpc(_m, _w)
                        Case &HE ' Transaction manager: begin (5), commit (7) or rollback (8) after ALL_HEADERS
                            Dim _pedido = BitConverter.ToInt16(_m, BitConverter.ToInt32(_m, 0))
                            SyncLock ConfigDoc
                                ' A rollback restores the snapshot of the whole table taken at
                                ' begin. This also discards rows that other sessions changed in
                                ' the meantime, unlike SQL Server, which undoes only this
                                ' transaction's own work.
                                If _pedido = 8 Then ConfigDoc.Clear() : ConfigDoc.AddRange(_copia) : Mostrar()
                                _copia = If(_pedido = 5, ConfigDoc.ToList(), Nothing)
                            End SyncLock
                            ' ENVCHANGE with the new and the old transaction descriptor, one of them empty
                            If _pedido = 5 Then
                                _w.Write(New Byte() {&HE3, 11, 0, 8, 8, 1, 0, 0, 0, 0, 0, 0, 0, 0})
                            Else
                                _w.Write(New Byte() {&HE3, 11, 0, CByte(_pedido + 2), 0, 8, 1, 0, 0, 0, 0, 0, 0, 0})
                            End If
                            Done(_w, &HFD, 0, 0)
                        Case Else
                            Continue Do
                    End Select
                    Dim _n = _r.Length + 8
                    _s.Write(New Byte() {4, 1, CByte(_n \ 256), CByte(_n Mod 256), 0, 0, 1, 0}, 0, 8)
                    _s.Write(_r.ToArray(), 0, _n - 8)
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    Private Function LerMensagem(s As Stream, ByRef tipo As Byte) As Byte()
        Dim _m As New MemoryStream
        Dim _h(7) As Byte
        Do
            Ler(s, _h)
            tipo = _h(0)
            Dim _d(_h(2) * 256 + _h(3) - 9) As Byte
            Ler(s, _d)
            _m.Write(_d, 0, _d.Length)
        Loop Until (_h(1) And 1) = 1
        Return _m.ToArray()
    End Function

    Private Sub Ler(s As Stream, b() As Byte)
        Dim _n = 0
        While _n < b.Length
            Dim _k = s.Read(b, _n, b.Length - _n)
            If _k = 0 Then Throw New EndOfStreamException
            _n += _k
        End While
    End Sub

    Private Sub Rpc(m() As Byte, w As BinaryWriter)
        Dim _r As New BinaryReader(New MemoryStream(m))
        _r.ReadBytes(_r.ReadInt32() - 4 + 6) ' ALL_HEADERS, 0xFFFF, procedure id, option flags
        Dim _sql As String = Nothing, _p As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        While _r.BaseStream.Position < m.Length
            Dim _nome = Encoding.Unicode.GetString(_r.ReadBytes(_r.ReadByte() * 2))
            _r.ReadByte()
            If _r.ReadByte() <> &HE7 Then Throw New IOException("Only nvarchar parameters are read")
            Dim _max = _r.ReadUInt16()
            _r.ReadBytes(5)
            Dim _b As New MemoryStream
            If _max = &HFFFF Then ' PLP chunks after the total length
                _r.ReadInt64()
                Dim _k = _r.ReadInt32()
                While _k > 0
                    _b.Write(_r.ReadBytes(_k), 0, _k)
                    _k = _r.ReadInt32()
                End While
            Else
                Dim _k = _r.ReadUInt16()
                If _k <> &HFFFF Then _b.Write(_r.ReadBytes(_k), 0, _k)
            End If
            ' The statement comes first, then the declarations and the parameters.
            Dim _v = Encoding.Unicode.GetString(_b.ToArray())
            If _sql Is Nothing Then _sql = _v Else _p(_nome) = _v
        End While
        Resposta(w, _sql, _p, True)
    End Sub

    Private Sub Done(w As BinaryWriter, token As Byte, estado As Integer, linhas As Long)
        w.Write(token) : w.Write(CUShort(estado)) : w.Write(CUShort(0)) : w.Write(linhas)
    End Sub

    Private Sub Resposta(w As BinaryWriter, sql As String, p As Dictionary(Of String, String), rpc As Boolean)
        Try
            Dim _n As Integer
            SyncLock ConfigDoc
                _n = Executar(sql, p)
            End SyncLock
            If rpc Then
                Done(w, &HFF, &H10, _n)
                w.Write(CByte(&H79)) : w.Write(0)
                Done(w, &HFE, 0, 0)
            Else
                Done(w, &HFD, &H10, _n)
            End If
        Catch ex As SqlErro
            Dim _msg = Encoding.Unicode.GetBytes(ex.Message), _srv = Encoding.Unicode.GetBytes("stand-in")
            w.Write(CByte(&HAA)) : w.Write(CUShort(14 + _msg.Length + _srv.Length))
            w.Write(ex.Numero) : w.Write(CByte(1)) : w.Write(CByte(16))
            w.Write(CUShort(_msg.Length \ 2)) : w.Write(_msg)
            w.Write(CByte(_srv.Length \ 2)) : w.Write(_srv) : w.Write(CByte(0)) : w.Write(1)
            Done(w, If(rpc, &HFE, &HFD), 2, 0)
        End Try
    End Sub

    Private Class SqlErro
        Inherits Exception
        Public Numero As Integer
        Public Sub New(numero As Integer, mensagem As String)
            MyBase.New(mensagem)
            Me.Numero = numero
        End Sub
    End Class

    Private Function Executar(sql As String, p As Dictionary(Of String, String)) As Integer
        Dim _m = Regex.Match(sql, "^\s*DELETE\s+FROM\s+ConfigDoc\s+WHERE\s+CodKey\s*>=\s*'(\w*)'\s+AND\s+CodKey\s*<=\s*'(\w*)'\s*$", RegexOptions.IgnoreCase)
        If _m.Success Then
            ' CodKey bounds are compared ordinally. SQL Server would compare them using the
            ' column's collation, which is case-insensitive for Latin1_General_CI_AS.
            Dim _n = ConfigDoc.RemoveAll(Function(r) String.CompareOrdinal(r(0), _m.Groups(1).Value) >= 0 AndAlso String.CompareOrdinal(r(0), _m.Groups(2).Value) <= 0)
            Mostrar()
            Return _n
        End If
        _m = Regex.Match(sql, "^\s*INSERT\s+INTO\s+ConfigDoc\s*\(\s*CodKey\s*,\s*InfoKey\s*,\s*Registo\s*\)\s*VALUES\s*\(\s*(@\w+)\s*,\s*(@\w+)\s*,\s*" &
                         "CONVERT\s*\(\s*nvarchar\s*\(\s*19\s*\)\s*,\s*GetDate\s*\(\s*\)\s*,\s*120\s*\)\s*\)\s*$", RegexOptions.IgnoreCase)
        If Not _m.Success Then Throw New SqlErro(102, "The SQL Server stand-in runs only frmMain's DELETE and INSERT on ConfigDoc: " & sql)
        For Each _g In {_m.Groups(1).Value, _m.Groups(2).Value}
            If Not p.ContainsKey(_g) Then Throw New SqlErro(137, "Must declare the scalar variable """ & _g & """.")
        Next
        ConfigDoc.Add({p(_m.Groups(1).Value), p(_m.Groups(2).Value), Now.ToString("yyyy-MM-dd HH:mm:ss")})
        Mostrar()
        Return 1
    End Function

    Private Sub Mostrar()
        Console.WriteLine("ConfigDoc (CodKey | InfoKey | Registo), " & ConfigDoc.Count & " rows:")
        For Each _r In ConfigDoc
            Console.WriteLine("  " & String.Join(" | ", _r))
        Next
    End Sub

End Module
