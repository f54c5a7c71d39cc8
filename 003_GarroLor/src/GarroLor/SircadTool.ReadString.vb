Imports System.IO
Imports System.Text

Namespace GarroLor
Partial Public Class SircadTool

#Region "Functions"

    ''' <summary>
    ''' Trims an string and removes all double spaces
    ''' </summary>
    ''' <param name="ts">Dirty string to clean</param>
    Private Shared Function NormalizeSpaces(ByVal ts As String) As String
        Dim ss = ""
        ts = ts.Trim()
        Do
            ' Replace makes one pass, so four spaces become two, then one; repeat until nothing
            ' changes.
            ss = ts.Replace("  ", " ")

            If ts = ss Then
                Exit Do
            Else
                ts = ss
            End If
        Loop
        Return ts
    End Function
    ''' <summary>
    ''' Clean up string from C code and trim it
    ''' </summary>
    ''' <param name="numBytes">number of bytes to read too</param>
    ''' <param name="binRead">pointer to the binary reader to read from the string into the bytes</param>
    Private Shared Function ReadTrimmedString(ByVal numBytes As Integer, ByRef binRead As BinaryReader) As String
        Dim bytesR() As Byte
        ' Near the end of the stream this returns fewer bytes, without an error.
        bytesR = binRead.ReadBytes(numBytes)
        Dim tString As String 'converted to string
        ' Default is the machine's ANSI code page, so non-ASCII bytes can decode differently on
        ' other machines.
        tString = System.Text.Encoding.Default.GetString(bytesR)
        If tString.Contains(Chr(0)) Then
            'remove 0 if in string, which signalls for C the end of the string, but can possesially appear in midflow
            tString = tString.Replace(Chr(0), "")
        End If
        Return Trim(tString)
    End Function

#End Region

End Class
End Namespace
