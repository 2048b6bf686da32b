' Stand-in for the maker's data-point conversion library, which can't be had here. It does the
' real KNX encodings of the data-point types that the project asks for.

Namespace DPT_info.DPT_info

    Public Class DPT_conversion

        ' 5.001 (scaling): 0..100 % to one byte 0..255. 17.001 (scene number): 0..63 as the byte itself.
        Public Function toDPT(ByVal dpt As String, ByVal value As Double) As Byte()
            Select Case dpt
                Case "5.001"
                    Return New Byte() {CByte(Math.Round(value * 255 / 100, MidpointRounding.AwayFromZero))}
                Case "17.001"
                    If value < 0 Or value > 63 Then Throw New ArgumentOutOfRangeException(NameOf(value))
                    Return New Byte() {CByte(value)}
                Case Else
                    Throw New NotSupportedException("DPT " & dpt)
            End Select
        End Function

        ' 1.001 gives "0" or "1", 5.001 a whole percentage (with " %" when unit is True), 16.000
        ' the text of up to 14 ASCII bytes.
        Public Function fromDPT(ByVal dpt As String, ByVal data As Object, Optional ByVal unit As Boolean = True) As String
            Dim bytes As Byte() = CType(data, Byte())
            Select Case dpt
                Case "1.001"
                    Return If(bytes(0) = 0, "0", "1")
                Case "5.001"
                    Return Math.Round(bytes(0) * 100 / 255, MidpointRounding.AwayFromZero) & If(unit, " %", "")
                Case "16.000"
                    Return System.Text.Encoding.ASCII.GetString(bytes, 0, Math.Min(14, bytes.Length)).TrimEnd(Chr(0))
                Case Else
                    Throw New NotSupportedException("DPT " & dpt)
            End Select
        End Function

    End Class

End Namespace
