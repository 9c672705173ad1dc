' Stand-in for StrConv(..., VbStrConv.TraditionalChinese), which Mono's VB runtime does not support:
' that one conversion (Simplified to Traditional Chinese) goes to Debian's libopencc with its
' s2t.json configuration; every other conversion goes to the VB runtime.

Public Module OpenCC
    <DllImport("libopencc.so.1.1")> Private Function opencc_open(ByVal ConfigFileName As String) As IntPtr
    End Function
    <DllImport("libopencc.so.1.1")> Private Function opencc_convert_utf8(ByVal Handle As IntPtr, ByVal Input() As Byte, ByVal Length As UIntPtr) As IntPtr
    End Function
    <DllImport("libopencc.so.1.1")> Private Sub opencc_convert_utf8_free(ByVal Text As IntPtr)
    End Sub

    Private mS2T As IntPtr = IntPtr.Zero

    Public Function StrConv(ByVal Str As String, ByVal Conversion As VbStrConv, Optional ByVal LocaleID As Integer = 0) As String
        If Conversion <> VbStrConv.TraditionalChinese Then Return Strings.StrConv(Str, Conversion, LocaleID)
        SyncLock GetType(OpenCC)
            If mS2T = IntPtr.Zero Then
                Dim h As IntPtr = opencc_open("s2t.json")
                If h = New IntPtr(-1) Then Throw New InvalidOperationException("libopencc cannot open s2t.json")
                mS2T = h
            End If
            Dim b() As Byte = System.Text.Encoding.UTF8.GetBytes(Str)
            Dim r As IntPtr = opencc_convert_utf8(mS2T, b, New UIntPtr(CUInt(b.Length)))
            If r = IntPtr.Zero Then Throw New InvalidOperationException("libopencc cannot convert the text")
            Dim n As Integer = 0
            While Marshal.ReadByte(r, n) <> 0
                n += 1
            End While
            Dim t(n - 1) As Byte
            Marshal.Copy(r, t, 0, n)
            opencc_convert_utf8_free(r)
            Return System.Text.Encoding.UTF8.GetString(t)
        End SyncLock
    End Function
End Module
