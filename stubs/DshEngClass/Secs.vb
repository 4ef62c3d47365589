' Stand-in for the engine library's SECS-II layer (DSHMSG, HSMS item access, DshLib helpers),
' written from the program's callers. SecsItem encodes and decodes SECS-II items.
Imports System.Text

Namespace DshEngClass

    ''' <summary>A SECS-II message as the engine hands it over: header fields and the body in buffer.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure DSHMSG
        Public stream As Integer
        Public [function] As Integer
        Public wbit As Integer
        Public length As Integer
        Public buffer As IntPtr
        Public item_pos As Integer
    End Structure

    ''' <summary>One SECS-II item: a list of items, or the data bytes of one format (big-endian).</summary>
    <Serializable>
    Public Class SecsItem
        Public Const F_L As Integer = 0, F_B As Integer = 8, F_BOOL As Integer = 9, F_A As Integer = 16, F_J As Integer = 17
        Public Const F_I8 As Integer = 24, F_I1 As Integer = 25, F_I2 As Integer = 26, F_I4 As Integer = 28
        Public Const F_F8 As Integer = 32, F_F4 As Integer = 36, F_U8 As Integer = 40, F_U1 As Integer = 41, F_U2 As Integer = 42, F_U4 As Integer = 44

        Public fmt As Integer
        Public items As New List(Of SecsItem)
        Public data As Byte() = New Byte() {}

        Public Sub New(ByVal fmt As Integer)
            Me.fmt = fmt
        End Sub

        Public Shared Function L(ByVal ParamArray xs() As SecsItem) As SecsItem
            Dim it As New SecsItem(F_L)
            it.items.AddRange(xs)
            Return it
        End Function

        Public Shared Function A(ByVal s As String) As SecsItem
            Dim it As New SecsItem(F_A)
            it.data = Encoding.Default.GetBytes(If(s, ""))
            Return it
        End Function

        ''' <summary>A numeric, binary or boolean item of the given format holding the values.</summary>
        Public Shared Function N(ByVal fmt As Integer, ByVal ParamArray vals() As Object) As SecsItem
            Dim it As New SecsItem(fmt)
            Dim sz As Integer = elem_size(fmt)
            Dim buf(vals.Length * sz - 1) As Byte
            For i As Integer = 0 To vals.Length - 1
                Dim b As Byte()
                Select Case fmt
                    Case F_F8 : b = BitConverter.GetBytes(CDbl(vals(i)))
                    Case F_F4 : b = BitConverter.GetBytes(CSng(vals(i)))
                    Case F_BOOL : b = New Byte() {If(CBool(vals(i)), 1, 0)}
                    Case F_U8, F_U4, F_U2, F_U1, F_B
                        b = BitConverter.GetBytes(CULng(vals(i)))
                    Case Else : b = BitConverter.GetBytes(CLng(vals(i)))
                End Select
                ' BitConverter is little-endian here: take the low bytes, reversed.
                For k As Integer = 0 To sz - 1
                    buf(i * sz + k) = b(sz - 1 - k)
                Next
            Next
            it.data = buf
            Return it
        End Function

        Public Shared Function U4(ByVal ParamArray v() As Object) As SecsItem
            Return N(F_U4, v)
        End Function
        Public Shared Function U1(ByVal ParamArray v() As Object) As SecsItem
            Return N(F_U1, v)
        End Function
        Public Shared Function Bin(ByVal ParamArray v() As Object) As SecsItem
            Return N(F_B, v)
        End Function
        Public Shared Function Bool(ByVal ParamArray v() As Object) As SecsItem
            Return N(F_BOOL, v)
        End Function

        Public Shared Function elem_size(ByVal fmt As Integer) As Integer
            Select Case fmt
                Case F_I8, F_U8, F_F8 : Return 8
                Case F_I4, F_U4, F_F4 : Return 4
                Case F_I2, F_U2 : Return 2
                Case Else : Return 1
            End Select
        End Function

        ''' <summary>Number of items of a list, or of elements (characters for ASCII).</summary>
        Public ReadOnly Property Count As Integer
            Get
                If fmt = F_L Then Return items.Count
                Return data.Length \ elem_size(fmt)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal i As Integer) As SecsItem
            Get
                Return items(i)
            End Get
        End Property

        Public Function Str() As String
            Return Encoding.Default.GetString(data)
        End Function

        ''' <summary>Element i as a number (Double for F4 / F8, Long or ULong otherwise).</summary>
        Public Function Value(Optional ByVal i As Integer = 0) As Object
            Return decode_value(data, i * elem_size(fmt), fmt)
        End Function

        Public Shared Function decode_value(ByVal buf As Byte(), ByVal off As Integer, ByVal fmt As Integer) As Object
            Dim sz As Integer = elem_size(fmt)
            Dim b(7) As Byte
            For k As Integer = 0 To sz - 1
                b(k) = buf(off + sz - 1 - k)
            Next
            Select Case fmt
                Case F_F8 : Return BitConverter.ToDouble(b, 0)
                Case F_F4 : Return CDbl(BitConverter.ToSingle(b, 0))
                Case F_I1 : Return CLng(CSByte(If(b(0) > 127, CInt(b(0)) - 256, b(0))))
                Case F_I2 : Return CLng(BitConverter.ToInt16(b, 0))
                Case F_I4 : Return CLng(BitConverter.ToInt32(b, 0))
                Case F_I8 : Return BitConverter.ToInt64(b, 0)
                Case Else : Return BitConverter.ToUInt64(b, 0)
            End Select
        End Function

        ''' <summary>The value as text: ASCII as it is, numbers separated by blanks.</summary>
        Public Overrides Function ToString() As String
            If fmt = F_A Or fmt = F_J Then Return Str()
            If fmt = F_L Then Return "<L[" & items.Count & "]>"
            Dim parts As New List(Of String)
            For i As Integer = 0 To Count - 1
                parts.Add(Value(i).ToString())
            Next
            Return String.Join(" ", parts)
        End Function

        Public Function Encode() As Byte()
            Dim ms As New IO.MemoryStream
            write_to(ms)
            Return ms.ToArray()
        End Function

        Private Sub write_to(ByVal ms As IO.MemoryStream)
            Dim n As Integer = If(fmt = F_L, items.Count, data.Length)
            Dim nb As Integer = If(n > &HFFFF, 3, If(n > &HFF, 2, 1))
            ms.WriteByte(CByte((fmt << 2) Or nb))
            For k As Integer = nb - 1 To 0 Step -1
                ms.WriteByte(CByte((n >> (8 * k)) And &HFF))
            Next
            If fmt = F_L Then
                For Each x In items
                    x.write_to(ms)
                Next
            Else
                ms.Write(data, 0, data.Length)
            End If
        End Sub

        ''' <summary>Reads the item at pos (header only when head_only: a list's items then follow).</summary>
        Public Shared Function Decode(ByVal buf As Byte(), ByRef pos As Integer, Optional ByVal head_only As Boolean = False) As SecsItem
            If pos >= buf.Length Then Throw New FormatException("end of message")
            Dim h As Integer = buf(pos)
            Dim nb As Integer = h And 3
            If nb = 0 OrElse pos + nb >= buf.Length + If(nb > 0, 0, 1) Then Throw New FormatException("bad item header")
            Dim n As Integer = 0
            For k As Integer = 1 To nb
                n = (n << 8) Or buf(pos + k)
            Next
            pos += 1 + nb
            Dim it As New SecsItem(h >> 2)
            If it.fmt = F_L Then
                For i As Integer = 1 To n
                    If head_only Then it.items.Add(Nothing) Else it.items.Add(Decode(buf, pos))
                Next
            Else
                If pos + n > buf.Length Then Throw New FormatException("item past end")
                it.data = New Byte(n - 1) {}
                Array.Copy(buf, pos, it.data, 0, n)
                pos += n
            End If
            Return it
        End Function

        ''' <summary>The body of a message, or Nothing when it has none.</summary>
        Public Shared Function FromMsg(ByRef m As DSHMSG) As SecsItem
            Dim b = MsgBytes(m)
            If b.Length = 0 Then Return Nothing
            Dim pos As Integer = 0
            Dim it = Decode(b, pos)
            If pos <> b.Length Then Throw New FormatException("bytes after the body")
            Return it
        End Function

        Public Shared Function MsgBytes(ByRef m As DSHMSG) As Byte()
            If m.buffer = IntPtr.Zero OrElse m.length <= 0 Then Return New Byte() {}
            Dim b(m.length - 1) As Byte
            Marshal.Copy(m.buffer, b, 0, m.length)
            Return b
        End Function

        ''' <summary>A message in CoTaskMem memory, freed by DshLib.DshFreeMessage.</summary>
        Public Shared Function ToMsg(ByVal s As Integer, ByVal f As Integer, ByVal wbit As Boolean, ByVal body As Byte()) As DSHMSG
            Dim m As New DSHMSG
            m.stream = s
            m.function = f
            m.wbit = If(wbit, 1, 0)
            m.length = body.Length
            m.buffer = Marshal.AllocCoTaskMem(Math.Max(1, body.Length))
            If body.Length > 0 Then Marshal.Copy(body, 0, m.buffer, body.Length)
            Return m
        End Function

        ''' <summary>The item in an SML-like notation, e.g. &lt;L [2] &lt;A "x"&gt; &lt;U4 1 2&gt;&gt;.</summary>
        Public Function ToSml(Optional ByVal indent As String = "") As String
            If fmt = F_L Then
                Dim sb As New StringBuilder(indent & "<L [" & items.Count & "]")
                For Each x In items
                    sb.Append(vbLf & x.ToSml(indent & "  "))
                Next
                Return sb.Append(vbLf & indent & ">").ToString()
            End If
            If fmt = F_A OrElse fmt = F_J Then Return indent & "<A """ & Str() & """>"
            Return indent & "<" & fmt_name(fmt) & If(Count > 0, " " & ToString(), "") & ">"
        End Function

        Public Shared Function fmt_name(ByVal fmt As Integer) As String
            Select Case fmt
                Case F_L : Return "L"
                Case F_B : Return "B"
                Case F_BOOL : Return "BOOLEAN"
                Case F_A : Return "A"
                Case F_J : Return "J"
                Case F_I8 : Return "I8"
                Case F_I1 : Return "I1"
                Case F_I2 : Return "I2"
                Case F_I4 : Return "I4"
                Case F_F8 : Return "F8"
                Case F_F4 : Return "F4"
                Case F_U8 : Return "U8"
                Case F_U1 : Return "U1"
                Case F_U2 : Return "U2"
                Case F_U4 : Return "U4"
            End Select
            Return "?" & fmt.ToString()
        End Function

        Public Shared Function fmt_code(ByVal name As String) As Integer
            For Each f In New Integer() {F_L, F_B, F_BOOL, F_A, F_J, F_I8, F_I1, F_I2, F_I4, F_F8, F_F4, F_U8, F_U1, F_U2, F_U4}
                If String.Compare(fmt_name(f), name, True) = 0 Then Return f
            Next
            Return -1
        End Function

        ''' <summary>Parses the SML-like notation of ToSml; values may be numbers, "text" or bare words.</summary>
        Public Shared Function ParseSml(ByVal s As String, ByRef pos As Integer) As SecsItem
            skip_ws(s, pos)
            If pos >= s.Length OrElse s(pos) <> "<"c Then Throw New FormatException("'<' expected at " & pos)
            pos += 1
            Dim st As Integer = pos
            While pos < s.Length AndAlso (Char.IsLetterOrDigit(s(pos)))
                pos += 1
            End While
            Dim f As Integer = fmt_code(s.Substring(st, pos - st))
            If f < 0 Then Throw New FormatException("unknown format " & s.Substring(st, pos - st))
            Dim it As New SecsItem(f)
            Dim texts As New List(Of String)
            Do
                skip_ws(s, pos)
                If pos >= s.Length Then Throw New FormatException("'>' expected")
                Dim c As Char = s(pos)
                If c = ">"c Then
                    pos += 1
                    Exit Do
                ElseIf c = "<"c Then
                    it.items.Add(ParseSml(s, pos))
                ElseIf c = "["c Then
                    pos = s.IndexOf("]"c, pos) + 1
                ElseIf c = """"c Then
                    Dim e As Integer = s.IndexOf(""""c, pos + 1)
                    texts.Add(s.Substring(pos + 1, e - pos - 1))
                    pos = e + 1
                Else
                    st = pos
                    While pos < s.Length AndAlso Not Char.IsWhiteSpace(s(pos)) AndAlso s(pos) <> ">"c AndAlso s(pos) <> "<"c
                        pos += 1
                    End While
                    texts.Add(s.Substring(st, pos - st))
                End If
            Loop
            If f = F_A OrElse f = F_J Then
                it.data = Encoding.Default.GetBytes(String.Join("", texts))
            ElseIf f <> F_L Then
                Dim vals As New List(Of Object)
                For Each t In texts
                    If f = F_BOOL Then
                        vals.Add(t.ToUpper() = "TRUE" OrElse t = "1")
                    ElseIf f = F_F4 OrElse f = F_F8 Then
                        vals.Add(Double.Parse(t, Globalization.CultureInfo.InvariantCulture))
                    ElseIf t.StartsWith("0x") Then
                        vals.Add(Convert.ToInt64(t.Substring(2), 16))
                    Else
                        vals.Add(Long.Parse(t))
                    End If
                Next
                it.data = N(f, vals.ToArray()).data
            End If
            Return it
        End Function

        Private Shared Sub skip_ws(ByVal s As String, ByRef pos As Integer)
            While pos < s.Length AndAlso Char.IsWhiteSpace(s(pos))
                pos += 1
            End While
        End Sub
    End Class

    ''' <summary>Item access of the engine: D_GetItem walks a message's items in order.</summary>
    Public Class HSMS
        Public Shared Sub D_InitItemGet(ByRef smsg As DSHMSG)
            smsg.item_pos = 0
        End Sub

        ''' <summary>
        ''' Reads the next item, which must have format fmt. A list gives its item count (its items
        ''' come next); data gives its byte length, copied into buf up to size bytes. -1 on a format
        ''' mismatch or at the end of the body.
        ''' </summary>
        Public Shared Function D_GetItem(ByRef smsg As DSHMSG, ByVal fmt As Integer, ByVal buf As Byte(), ByVal size As Integer) As Integer
            Try
                Dim b = SecsItem.MsgBytes(smsg)
                Dim pos As Integer = smsg.item_pos
                Dim it = SecsItem.Decode(b, pos, True)
                If it.fmt <> fmt Then Return -1
                smsg.item_pos = pos
                If fmt = SecsItem.F_L Then Return it.items.Count
                Array.Copy(it.data, buf, Math.Min(Math.Min(size, it.data.Length), If(buf Is Nothing, 0, buf.Length)))
                Return it.data.Length
            Catch ex As FormatException
                Return -1
            End Try
        End Function

        Public Shared Function get_ic_name(ByVal fmt As Integer) As String
            Return SecsItem.fmt_name(fmt)
        End Function
    End Class

    ''' <summary>Helpers of the engine library: message release and value rendering.</summary>
    Public Class DshLib
        Public Shared Sub DshFreeMessage(ByRef msg As DSHMSG)
            If msg.buffer <> IntPtr.Zero Then Marshal.FreeCoTaskMem(msg.buffer)
            msg.buffer = IntPtr.Zero
            msg.length = 0
        End Sub

        ''' <summary>Data bytes (SECS-II order) followed by a 0 byte, in CoTaskMem memory.</summary>
        Public Shared Function alloc_value(ByVal data As Byte()) As IntPtr
            Dim p = Marshal.AllocCoTaskMem(data.Length + 1)
            Marshal.Copy(data, 0, p, data.Length)
            Marshal.WriteByte(p, data.Length, 0)
            Return p
        End Function

        ''' <summary>The values at ptr as text; size counts elements (characters for ASCII).</summary>
        Public Shared Function DshPtrToFmtDataString(ByVal ptr As IntPtr, ByVal fmt As Integer, ByVal size As Integer) As String
            If ptr = IntPtr.Zero Then Return ""
            Dim it As New SecsItem(fmt)
            Dim n As Integer = Math.Max(0, size) * SecsItem.elem_size(fmt)
            it.data = New Byte(n - 1) {}
            If n > 0 Then Marshal.Copy(ptr, it.data, 0, n)
            Return it.ToString()
        End Function

        ''' <summary>The first value (all text for ASCII) at ptr.</summary>
        Public Shared Function ptr_to_string(ByVal ptr As IntPtr, ByVal fmt As Integer) As String
            If ptr = IntPtr.Zero Then Return ""
            If fmt = SecsItem.F_A OrElse fmt = SecsItem.F_J Then Return Marshal.PtrToStringAnsi(ptr)
            Return DshPtrToFmtDataString(ptr, fmt, 1)
        End Function

        Public Shared Function LeftPad(ByVal s As String, ByVal n As Integer) As String
            Return s.PadLeft(n)
        End Function
    End Class

End Namespace
