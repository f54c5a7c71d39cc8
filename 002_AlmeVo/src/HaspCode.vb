Option Explicit On

Imports Microsoft.VisualBasic.Interaction
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Holds the licence state for one application in shared fields and decides whether it may run. The
''' check needs a HASP key, read through Genuine.dll, and a CODE file on disk, and the two must
''' agree. ScnpHaspCodeSetAppInfo has to run first because it fills AppInfo, CodeFile and the empty
''' option tables. ScnpHaspCodeGetLicense then fills the user, expiry, licence-form and option
''' fields that the getters and ScnpHaspCodeCheckOption read.
''' </summary>
Friend Class HaspCode
    ''' <summary>
    ''' Genuine.dll entry points for the key. The code treats a Short result from HaspLogin or
    ''' HaspRead as success only when it is 0, and it never checks the result of HaspLogout.
    ''' </summary>
    Private Declare Function HaspLogin Lib "Genuine.dll" (ByVal ProgramNo As Short) As Short
    Private Declare Function HaspLogout Lib "Genuine.dll" () As Short
    Private Declare Function HaspRead Lib "Genuine.dll" (ByRef Dat As Byte) As Short
    Private Declare Sub SetHaspType Lib "Genuine.dll" (ByVal HaspType As Short)

    ''' <summary>
    ''' Describes the running application. ScnpHaspCodeSetAppInfo builds it from its arguments, and
    ''' the licence check compares it with both the key and the CODE file.
    ''' </summary>
    Friend Structure HaspCodeApplicationInfo
        Friend ID As Long               'ID ( 1=データベース運用基盤, …… )
        Friend Name As String           '名称 ( データ運用基盤 Ver.xx.xx )
        Friend Version As Integer       'バージョン (MajorVersion * 100 + MinorVersion)
        Friend Revision As Integer      'プログラムリビジョン (0, 1, …… )
        Friend OptionExist As Boolean   'オプションで個別にライセンスをかけるか否か
        Friend AppPath As String
    End Structure

    ''' <summary>
    ''' Licence data after parsing. It fills stcCodeData from a CODE file and stcHaspData from the
    ''' key, which sets only HaspFormat, UserID, UserName and AppID. OptionIDs is 1-based and slot 0
    ''' is unused.
    ''' </summary>
    Friend Structure HaspCodeDataStructure
        Friend CodeFormat As Short      'CODEファイルフォーマット
        Friend HaspFormat As Short      'HASPeプロテクトフォーマット
        Friend UserID As String         'ユーザーコード
        Friend UserName As String       'ユーザーネーム
        Friend AppID As Integer         'ライセンス情報
        Friend AppVer As Short          'ライセンス情報
        Friend OptionIDs() As Integer   'ライセンス付与済み追加オプション機能ID
        Friend ExpirationDate As Date   '使用期限
        Friend LastRunRev As Short      '最終実行プログラムリビジョン番号
        Friend LicenseForm As Integer
    End Structure

    ''' <summary>
    ''' Parsed form of a format-100 CODE file. It matches HaspCodeDataStructure except that it has
    ''' no LicenseForm, which that format does not store.
    ''' </summary>
    Friend Structure HaspCodeData100Structure
        Friend CodeFormat As Short      'CODEファイルフォーマット
        Friend HaspFormat As Short      'HASPeプロテクトフォーマット
        Friend UserID As String         'ユーザーコード
        Friend UserName As String       'ユーザーネーム
        Friend AppID As Integer         'ライセンス情報
        Friend AppVer As Short          'ライセンス情報
        Friend OptionIDs() As Integer   'ライセンス付与済み追加オプション機能ID
        Friend ExpirationDate As Date   '使用期限
        Friend LastRunRev As Short      '最終実行プログラムリビジョン番号
    End Structure

    ''' <summary>
    ''' One option that the application registered through ScnpHaspCodeSetOptionName. The name only
    ''' feeds the licence-error message in ScnpHaspCodeCheckOption.
    ''' </summary>
    Friend structure appOptionStructure
        Friend appOptionID as Long
        Friend appOptionName as String
    End Structure
    ''' <summary>
    ''' Raw text bytes of one option ID, sized from its length word in the CODE file header.
    ''' </summary>
    Friend structure CodeFileOptionsByteStructure
        Friend OptionIDsByte() as Byte
    End Structure
    ''' <summary>
    ''' Raw text bytes of each field of a format-110 CODE file, taken from the file body before they
    ''' are converted to numbers, strings and dates. Each array has one byte more than the length
    ''' word stored for it in the header.
    ''' </summary>
    Friend Structure CodeFileByteStructure
        Friend HaspFormatByte() as Byte
        Friend UserIDByte() As Byte         'ユーザーコード
        Friend UserNameByte() As Byte       'ユーザーネーム
        Friend AppIDByte() As Byte         'ライセンス情報
        Friend AppVerByte() As Byte          'ライセンス情報
        Friend OptionIDs() As CodeFileOptionsByteStructure   'ライセンス付与済み追加オプション機能ID
        Friend ExpirationDateByte() As Byte   '使用期限
        Friend LastRunRevByte() As Byte      '最終実行プログラムリビジョン番号
        Friend LicenseFormByte() as Byte
    End Structure
    ''' <summary>
    ''' Raw field bytes for a format-100 CODE file. It has the same layout as the format-110 one but
    ''' no licence-form field.
    ''' </summary>
    Friend Structure CodeFileByte100Structure
        Friend HaspFormatByte() as Byte
        Friend UserIDByte() As Byte         'ユーザーコード
        Friend UserNameByte() As Byte       'ユーザーネーム
        Friend AppIDByte() As Byte         'ライセンス情報
        Friend AppVerByte() As Byte          'ライセンス情報
        Friend OptionIDs() As CodeFileOptionsByteStructure   'ライセンス付与済み追加オプション機能ID
        Friend ExpirationDateByte() As Byte   '使用期限
        Friend LastRunRevByte() As Byte      '最終実行プログラムリビジョン番号
    End Structure

    ''' <summary>
    ''' The only CODE file format that passes the final check is 110, and the HaspFormat text inside
    ''' a CODE file must convert to 300. A format-100 file is accepted only after it is converted
    ''' into the 110 shape.
    ''' </summary>
    Private Const CodeFormatVersion As Short = 110
    Private Const HaspFormatVersion as short = 300
    ''' <summary>
    ''' stcCodeData comes from the CODE file and stcHaspData from the key. ScnpHaspCodeGetLicense
    ''' compares the two field by field.
    ''' </summary>
    Private Shared stcCodeData As HaspCodeDataStructure
    Private Shared stcHaspData As HaspCodeDataStructure

    ''' <summary>
    ''' Full path of the CODE file: AppPath, a backslash, the application ID and ".code".
    ''' ScnpHaspCodeGetLicense may add ".&lt;UserID&gt;" to it.
    ''' </summary>
    Private Shared CodeFile As String
    ''' <summary>
    ''' Registered options, 1-based, with slot 0 left empty by ScnpHaspCodeSetAppInfo. It is used
    ''' only to name an option in error messages.
    ''' </summary>
    Private Shared appOptions() As appOptionStructure
    ''' <summary>
    ''' Licensed option IDs copied from the CODE file. The count equals their upper bound, so
    ''' entries run from 1 to HaspCodeOptionCount and the count stays 0 until a licence check
    ''' succeeds.
    ''' </summary>
    Private Shared HaspCodeOptionCount As Integer
    Private Shared HaspCodeOptionID() As Long

    Private Shared AppInfo As HaspCodeApplicationInfo

    ''' <summary>
    ''' Values published to callers through the getter functions. They are set only when
    ''' ScnpHaspCodeGetLicense succeeds and keep their defaults until then.
    ''' </summary>
    Private Shared UserName, UserID As String
    Private Shared ExpirationDate As Date
    Private Shared LicenseForm As Integer


    ''' <summary>
    ''' Reads only the leading Int16 of the file to choose a parser, then reopens the file in the
    ''' parser for the full read. stcCodeData is replaced only when the function returns True, so a
    ''' failed read leaves the earlier data in place.
    ''' </summary>
    Private Shared Function AccessCodeFile(ByVal File As String) As Boolean
        Dim CodeFormat As Short, ReadCodeData As New HaspCodeDataStructure
        AccessCodeFile = False
        ' An empty path or a missing file returns False without opening anything.
        If Not File = "" AndAlso My.Computer.FileSystem.FileExists(File) Then
            Dim EndOfFile As Boolean = False
            Dim fs As New System.IO.FileStream(File, IO.FileMode.Open, IO.FileAccess.Read)
            Dim br As New System.IO.BinaryReader(fs)
            Try
                ' A file shorter than two bytes throws here. EndOfFile then records the failure
                ' and the Finally block still closes the reader and the stream.
                CodeFormat = br.ReadInt16                       'CODEファイルフォーマットのチェック
            Catch ex As Exception
                EndOfFile = True
            Finally
                br.Close() : fs.Close()

            End Try
            If Not EndOfFile Then
                ' Format 100 and format 110 each have their own parser. Both parsers hand back the
                ' data in the 110 shape.
                Select Case CodeFormat
                    Case 100
                        If Not AccessReadCodeFile100(File, ReadCodeData) Then _
                            Exit Function
                    Case CodeFormatVersion
                        If Not AccessReadCodeFile110(File, ReadCodeData) Then _
                            Exit Function
                End Select
                AccessCodeFile = True
            End If
        End If
        If AccessCodeFile Then _
            stcCodeData = ReadCodeData
    End Function

    ''' <summary>
    ''' Logs into the key, reads 112 bytes from it and logs out. It fills only the format, user ID,
    ''' user name and application ID of stcHaspData. A nonzero status from login or read is passed
    ''' back through HaspErrorCode, and an exception leaves that code at 0.
    ''' </summary>
    Private Shared Function AccessHasp(Optional ByVal SilentOption As Boolean = False, Optional ByRef HaspErrorCode As Short = 0) As Boolean
        AccessHasp = False
        Try
            SetHaspType(1 + 10)
            ' When login fails, the function exits at once, so HaspLogout is called only after a
            ' successful login.
            Dim HaspResult As Short = HaspLogin(-32767), HaspRdCdBuffer() As Byte
            If HaspResult = 0 Then
                ReDim HaspRdCdBuffer(111)
            Else
                HaspErrorCode = HaspResult
                Exit Function
            End If
            ' HaspRead receives the first buffer element by reference and fills the 112-byte
            ' buffer from offset 0.
            Dim HaspReadResult As Short = HaspRead(HaspRdCdBuffer(0))
            If HaspReadResult = 0 Then
                ' Key memory layout: an Int16 format at offset 0, an 8-byte user ID at 2, a
                ' 50-byte user name at 10 and an Int32 application ID at 60. The text is decoded
                ' in the default encoding and trimmed, and HaspFormat is not compared with 300
                ' here.
                stcHaspData.HaspFormat = BitConverter.ToInt16(HaspRdCdBuffer, 0)
                stcHaspData.UserID = Trim(System.Text.Encoding.Default.GetString(HaspRdCdBuffer, 2, 8))
                stcHaspData.UserName = _
                    Trim(System.Text.Encoding.Default.GetString(HaspRdCdBuffer, 10, 50))
                stcHaspData.AppID = BitConverter.ToInt32(HaspRdCdBuffer, 60)
                AccessHasp = True
            Else
                HaspErrorCode = HaspReadResult
            End If
            Dim HaspExitResult As Short = HaspLogout()
        Catch Exc As Exception
            ' With SilentOption set, errors raised by the DLL calls produce no message box and
            ' give only a False result.
            If Not SilentOption Then
                MessageBox.Show(Exc.Message.ToString(), _
                AppInfo.Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            AccessHasp = False
        End Try
    End Function

    ''' <summary>
    ''' Parses a format-100 CODE file into the 110 shape. The header holds a format word and then
    ''' one Int16 length per field, and the body holds the field texts. A failure at any stage sets
    ''' EndOfFile and returns False, and HaspCode is written only after every stage has succeeded.
    ''' </summary>
    Private Shared Function AccessReadCodeFile100(ByVal File As String, _
                                            ByRef HaspCode As HaspCodeDataStructure) As Boolean
        AccessReadCodeFile100 = False
        Dim CodeFormat As Integer = 100
        Dim CodeFormatData As HaspCodeData100Structure = Nothing, _
            CodeFileByteData As CodeFileByte100Structure = Nothing
        ' EndOfFile serves as a general failure flag here, not only as end of stream: any read,
        ' copy or conversion error sets it.
        Dim EndOfFile As Boolean, CodeFormatDataReadCounter As Short = 0, _
            PhysicalRecordByte() As Byte = Nothing, HaspFileByte() As Byte = Nothing
        EndOfFile = False
        Dim StartReadIndex As Integer, Counter As Integer, WriteIndex As Integer, ReadIndex As Integer
        Dim fs As New System.IO.FileStream(File, IO.FileMode.Open, IO.FileAccess.Read)
        Dim br As New System.IO.BinaryReader(fs)
        Try
            CodeFormatData.CodeFormat = br.ReadInt16            'CODEファイルフォーマットの読込み
            ' Each length word is an upper bound for ReDim, so the field gets one byte more than
            ' the stored value. A stored 7 gives an 8-byte field.
            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長
            ReDim CodeFileByteData.HaspFormatByte(CodeFormatDataReadCounter)
            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長
            ReDim CodeFileByteData.UserIDByte(CodeFormatDataReadCounter)
            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長
            ReDim CodeFileByteData.UserNameByte(CodeFormatDataReadCounter)
            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長
            ReDim CodeFileByteData.AppIDByte(CodeFormatDataReadCounter)
            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長
            ReDim CodeFileByteData.AppVerByte(CodeFormatDataReadCounter)

            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長読込み
            ' The next word is the option count n. ReDim makes n+1 entries and leaves slot 0
            ' unused, and the loop then reads one length word for each of options 1 to n. A count
            ' of 0 reads no option lengths.
            ReDim CodeFileByteData.OptionIDs(CodeFormatDataReadCounter)
            For ReadIndex = 1 To CodeFileByteData.OptionIDs.Length - 1
                CodeFormatDataReadCounter = br.ReadInt16        'データ領域の内容長読込み
                ReDim CodeFileByteData.OptionIDs(ReadIndex).OptionIDsByte(CodeFormatDataReadCounter)
            Next

            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長読込み
            ReDim CodeFileByteData.ExpirationDateByte(CodeFormatDataReadCounter)
            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長読込み
            ReDim CodeFileByteData.LastRunRevByte(CodeFormatDataReadCounter)
            ' Takes everything after the header as the body. ReadBytes stops at the end of the
            ' stream, so PhysicalRecordByte ends up holding exactly the remaining bytes, even
            ' though the requested count is one more than that.
            ReDim PhysicalRecordByte((fs.Length - fs.Position) + 1)
            PhysicalRecordByte = br.ReadBytes(PhysicalRecordByte.Length - 1)
        Catch Exc As Exception
            EndOfFile = True
        Finally
            br.Close() : fs.Close()
        End Try

        If Not EndOfFile Then

            'Haspフォーマットデータの取得
            If CodeFormatData.CodeFormat = CodeFormat Then
                ' In the body, the meaningful bytes sit at even offsets in reverse order. With a
                ' 6-byte body, (5/2)-1 = 1.5 rounds to 2, so the array gets three slots, and the
                ' loop fills them from offsets 4, 2 and 0 in turn.
                ReDim HaspFileByte((((PhysicalRecordByte.Length - 1) / 2) - 1))
                WriteIndex = 0
                StartReadIndex = UBound(PhysicalRecordByte) - 1
                For Counter = StartReadIndex To 0 Step -2
                    HaspFileByte(WriteIndex) = PhysicalRecordByte(Counter)
                    WriteIndex = WriteIndex + 1
                Next

                ' Slices the decoded bytes into the fields in header order. If the body is shorter
                ' than the header lengths require, an index error ends the copy and sets
                ' EndOfFile.
                Try
                    ReadIndex = 0
                    For WriteIndex = 0 To UBound(CodeFileByteData.HaspFormatByte)
                        CodeFileByteData.HaspFormatByte(WriteIndex) = HaspFileByte(ReadIndex)
                        ReadIndex = ReadIndex + 1
                    Next
                    For WriteIndex = 0 To UBound(CodeFileByteData.UserIDByte)
                        CodeFileByteData.UserIDByte(WriteIndex) = HaspFileByte(ReadIndex)
                        ReadIndex = ReadIndex + 1
                    Next
                    For WriteIndex = 0 To UBound(CodeFileByteData.UserNameByte)
                        CodeFileByteData.UserNameByte(WriteIndex) = HaspFileByte(ReadIndex)
                        ReadIndex = ReadIndex + 1
                    Next
                    For WriteIndex = 0 To UBound(CodeFileByteData.AppIDByte)
                        CodeFileByteData.AppIDByte(WriteIndex) = HaspFileByte(ReadIndex)
                        ReadIndex = ReadIndex + 1
                    Next
                    For WriteIndex = 0 To UBound(CodeFileByteData.AppVerByte)
                        CodeFileByteData.AppVerByte(WriteIndex) = HaspFileByte(ReadIndex)
                        ReadIndex = ReadIndex + 1
                    Next
                    For Counter = 1 To UBound(CodeFileByteData.OptionIDs)
                        For WriteIndex = 0 To UBound(CodeFileByteData.OptionIDs(Counter).OptionIDsByte)
                            CodeFileByteData.OptionIDs(Counter).OptionIDsByte(WriteIndex) = HaspFileByte(ReadIndex)
                            ReadIndex = ReadIndex + 1
                        Next
                    Next
                    For WriteIndex = 0 To UBound(CodeFileByteData.ExpirationDateByte)
                        CodeFileByteData.ExpirationDateByte(WriteIndex) = HaspFileByte(ReadIndex)
                        ReadIndex = ReadIndex + 1
                    Next
                    For WriteIndex = 0 To UBound(CodeFileByteData.LastRunRevByte)
                        CodeFileByteData.LastRunRevByte(WriteIndex) = HaspFileByte(ReadIndex)
                        ReadIndex = ReadIndex + 1
                    Next
                Catch Exc As Exception
                    EndOfFile = True
                End Try

                If Not EndOfFile Then

                    ' Fields are stored as text in the system default encoding. A non-numeric
                    ' value or an invalid date makes CShort, CInt or CDate throw, and the file is
                    ' rejected.
                    Try
                        CodeFormatData.HaspFormat = _
                        CShort(Trim(System.Text.Encoding.Default.GetString(CodeFileByteData.HaspFormatByte)))
                        CodeFormatData.UserID = Trim(System.Text.Encoding.Default.GetString(CodeFileByteData.UserIDByte))
                        CodeFormatData.UserName = Trim(System.Text.Encoding.Default.GetString(CodeFileByteData.UserNameByte))
                        CodeFormatData.AppID = CInt(System.Text.Encoding.Default.GetString(CodeFileByteData.AppIDByte))
                        CodeFormatData.AppVer = CShort(System.Text.Encoding.Default.GetString(CodeFileByteData.AppVerByte))
                        ReDim CodeFormatData.OptionIDs(UBound(CodeFileByteData.OptionIDs))
                        For Counter = 1 To UBound(CodeFileByteData.OptionIDs)
                            CodeFormatData.OptionIDs(Counter) = _
                                    CInt(System.Text.Encoding.Default.GetString(CodeFileByteData.OptionIDs(Counter).OptionIDsByte))
                        Next
                        CodeFormatData.ExpirationDate = CDate(System.Text.Encoding.Default.GetString(CodeFileByteData.ExpirationDateByte))
                        CodeFormatData.LastRunRev = CShort(System.Text.Encoding.Default.GetString(CodeFileByteData.LastRunRevByte))

                    Catch Exc As Exception
                        EndOfFile = True
                    End Try

                    ' The file is accepted only when its HaspFormat text equals 300. The result is
                    ' then stored as format 110 with LicenseForm 0, so HaspCodeIsDemo and
                    ' HaspCodeIsLimited both return False for these files.
                    If Not EndOfFile AndAlso _
                        CodeFormatData.HaspFormat = HaspFormatVersion Then
                        HaspCode.CodeFormat = CodeFormatVersion
                        HaspCode.HaspFormat = CodeFormatData.HaspFormat
                        HaspCode.UserID = CodeFormatData.UserID
                        HaspCode.UserName = CodeFormatData.UserName
                        HaspCode.AppID = CodeFormatData.AppID
                        HaspCode.AppVer = CodeFormatData.AppVer
                        HaspCode.OptionIDs = CodeFormatData.OptionIDs
                        HaspCode.ExpirationDate = CodeFormatData.ExpirationDate
                        HaspCode.LastRunRev = CodeFormatData.LastRunRev
                        HaspCode.LicenseForm = 0
                        AccessReadCodeFile100 = True
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Parses a format-110 CODE file in the same steps as the format-100 parser. It has one more
    ''' length word and one more body field, LicenseForm, and it writes straight into HaspCode. That
    ''' means HaspCode can be left partly filled even when the function returns False.
    ''' </summary>
    Private Shared Function AccessReadCodeFile110(ByVal File As String, _
                                        ByRef HaspCode As HaspCodeDataStructure) As Boolean
        AccessReadCodeFile110 = False
        Dim stcCodeFileByte As CodeFileByteStructure = Nothing
        Dim EndOfFile As Boolean, CodeFormatDataReadCounter As Short = 0, _
            PhysicalRecordByte() As Byte = Nothing, HaspFileByte() As Byte = Nothing
        EndOfFile = False
        Dim StartReadIndex As Integer, Counter As Integer, WriteIndex As Integer, ReadIndex As Integer
        Dim fs As New System.IO.FileStream(File, IO.FileMode.Open, IO.FileAccess.Read)
        Dim br As New System.IO.BinaryReader(fs)
        Try
            ' The format word is checked against 110 only after the whole header has been read.
            HaspCode.CodeFormat = br.ReadInt16            'CODEファイルフォーマットの読込み
            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長
            ReDim stcCodeFileByte.HaspFormatByte(CodeFormatDataReadCounter)
            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長
            ReDim stcCodeFileByte.UserIDByte(CodeFormatDataReadCounter)
            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長
            ReDim stcCodeFileByte.UserNameByte(CodeFormatDataReadCounter)
            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長
            ReDim stcCodeFileByte.AppIDByte(CodeFormatDataReadCounter)
            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長
            ReDim stcCodeFileByte.AppVerByte(CodeFormatDataReadCounter)

            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長読込み
            ReDim stcCodeFileByte.OptionIDs(CodeFormatDataReadCounter)
            For ReadIndex = 1 To stcCodeFileByte.OptionIDs.Length - 1
                CodeFormatDataReadCounter = br.ReadInt16        'データ領域の内容長読込み
                ReDim stcCodeFileByte.OptionIDs(ReadIndex).OptionIDsByte(CodeFormatDataReadCounter)
            Next

            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長読込み
            ReDim stcCodeFileByte.ExpirationDateByte(CodeFormatDataReadCounter)
            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長読込み
            ReDim stcCodeFileByte.LastRunRevByte(CodeFormatDataReadCounter)
            ' LicenseForm's length word comes last in the header, after LastRunRev. It is the only
            ' header difference from format 100.
            CodeFormatDataReadCounter = br.ReadInt16            'データ領域の内容長読込み
            ReDim stcCodeFileByte.LicenseFormByte(CodeFormatDataReadCounter)
            ' As in the format-100 parser, the body ends up as exactly the bytes left after the
            ' header.
            ReDim PhysicalRecordByte((fs.Length - fs.Position) + 1)
            PhysicalRecordByte = br.ReadBytes(PhysicalRecordByte.Length - 1)
        Catch Exc As Exception
            EndOfFile = True
        Finally
            br.Close() : fs.Close()
        End Try

        ' The body is decoded the same way: bytes are taken from even offsets, last first.
        If Not EndOfFile AndAlso HaspCode.CodeFormat = CodeFormatVersion Then

            'Haspフォーマットデータの取得
            ReDim HaspFileByte((((PhysicalRecordByte.Length - 1) / 2) - 1))
            WriteIndex = 0
            StartReadIndex = UBound(PhysicalRecordByte) - 1
            For Counter = StartReadIndex To 0 Step -2
                HaspFileByte(WriteIndex) = PhysicalRecordByte(Counter)
                WriteIndex = WriteIndex + 1
            Next

            Try
                ReadIndex = 0
                For WriteIndex = 0 To UBound(stcCodeFileByte.HaspFormatByte)
                    stcCodeFileByte.HaspFormatByte(WriteIndex) = HaspFileByte(ReadIndex)
                    ReadIndex = ReadIndex + 1
                Next
                For WriteIndex = 0 To UBound(stcCodeFileByte.UserIDByte)
                    stcCodeFileByte.UserIDByte(WriteIndex) = HaspFileByte(ReadIndex)
                    ReadIndex = ReadIndex + 1
                Next
                For WriteIndex = 0 To UBound(stcCodeFileByte.UserNameByte)
                    stcCodeFileByte.UserNameByte(WriteIndex) = HaspFileByte(ReadIndex)
                    ReadIndex = ReadIndex + 1
                Next
                For WriteIndex = 0 To UBound(stcCodeFileByte.AppIDByte)
                    stcCodeFileByte.AppIDByte(WriteIndex) = HaspFileByte(ReadIndex)
                    ReadIndex = ReadIndex + 1
                Next
                For WriteIndex = 0 To UBound(stcCodeFileByte.AppVerByte)
                    stcCodeFileByte.AppVerByte(WriteIndex) = HaspFileByte(ReadIndex)
                    ReadIndex = ReadIndex + 1
                Next
                For Counter = 1 To UBound(stcCodeFileByte.OptionIDs)
                    For WriteIndex = 0 To UBound(stcCodeFileByte.OptionIDs(Counter).OptionIDsByte)
                        stcCodeFileByte.OptionIDs(Counter).OptionIDsByte(WriteIndex) = HaspFileByte(ReadIndex)
                        ReadIndex = ReadIndex + 1
                    Next
                Next
                For WriteIndex = 0 To UBound(stcCodeFileByte.ExpirationDateByte)
                    stcCodeFileByte.ExpirationDateByte(WriteIndex) = HaspFileByte(ReadIndex)
                    ReadIndex = ReadIndex + 1
                Next
                For WriteIndex = 0 To UBound(stcCodeFileByte.LastRunRevByte)
                    stcCodeFileByte.LastRunRevByte(WriteIndex) = HaspFileByte(ReadIndex)
                    ReadIndex = ReadIndex + 1
                Next
                ' LicenseForm's text comes last in the body, so its bytes are copied after
                ' LastRunRev.
                For WriteIndex = 0 To UBound(stcCodeFileByte.LicenseFormByte)
                    stcCodeFileByte.LicenseFormByte(WriteIndex) = HaspFileByte(ReadIndex)
                    ReadIndex = ReadIndex + 1
                Next
            Catch Exc As Exception
                EndOfFile = True
            End Try

            If Not EndOfFile Then

                Try
                    HaspCode.HaspFormat = _
                    CShort(Trim(System.Text.Encoding.Default.GetString(stcCodeFileByte.HaspFormatByte)))
                    HaspCode.UserID = Trim(System.Text.Encoding.Default.GetString(stcCodeFileByte.UserIDByte))
                    HaspCode.UserName = Trim(System.Text.Encoding.Default.GetString(stcCodeFileByte.UserNameByte))
                    HaspCode.AppID = CInt(System.Text.Encoding.Default.GetString(stcCodeFileByte.AppIDByte))
                    HaspCode.AppVer = CShort(System.Text.Encoding.Default.GetString(stcCodeFileByte.AppVerByte))
                    ReDim HaspCode.OptionIDs(UBound(stcCodeFileByte.OptionIDs))
                    For Counter = 1 To UBound(stcCodeFileByte.OptionIDs)
                        HaspCode.OptionIDs(Counter) = _
                                CInt(System.Text.Encoding.Default.GetString(stcCodeFileByte.OptionIDs(Counter).OptionIDsByte))
                    Next
                    HaspCode.ExpirationDate = CDate(System.Text.Encoding.Default.GetString(stcCodeFileByte.ExpirationDateByte))
                    HaspCode.LastRunRev = CShort(System.Text.Encoding.Default.GetString(stcCodeFileByte.LastRunRevByte))
                    ' LicenseForm is converted with CShort and stored in an Integer field.
                    ' HaspCodeIsDemo checks it for 2 and HaspCodeIsLimited for 4.
                    HaspCode.LicenseForm = CShort(System.Text.Encoding.Default.GetString(stcCodeFileByte.LicenseFormByte))

                Catch Exc As Exception
                    EndOfFile = True
                End Try

                ' As with format 100, a HaspFormat other than 300 rejects the file even when every
                ' field parsed.
                If Not EndOfFile AndAlso _
                    HaspCode.HaspFormat = HaspFormatVersion Then

                    AccessReadCodeFile110 = True
                End If
            End If
        End If
    End Function



    'コード管理を初期化します
    '   AppID               ：   アプリケーションIDを指定します
    '   AppName具体的は『名称 Ver.xx.xx』書式で指定します
    '   MajorVersion                ：   メジャーバージョンを指定します
    '   MinorVersion                ：   マイナーバージョンを指定します
    '   Revision            ：   プログラムリビジョンを指定します
    '   OptionExist         ：   このアプリケーションがオプションを持つまたは持たない(False)を指定します
    '   AppPath具体的はコードファイルが『WSP\App』に保存させる場合『\』付きパスで設定してください。
    '   MsgTitle, MsgText, MsgFlg ：   the licence service's part of the registration; HASP does not use them
    ' Returns -1 to go on to the licence check, or the licence service's answer (2: install its tool).
    Friend Shared Function ScnpHaspCodeSetAppInfo(ByVal AppID As Long, ByVal AppName As String, _
                                            ByVal MajorVersion As Integer, ByVal MinorVersion As Integer, ByVal Revision As Integer, _
                                            ByVal OptionExist As Boolean, ByVal AppPath As String, _
                                            ByVal MsgTitle As String, ByVal MsgText As String, ByVal MsgFlg As Boolean) As Integer
        ' OK is never set to False, so the value returned always comes from
        ' ClientDll.SetAppInfoRetCode.
        Dim OK As Boolean = True
        AppInfo.ID = AppID
        ' Builds the display name used as every message title and as the registry section. AppName
        ' "X" with version 3 and 5 gives "X Ver.3.05", and AppInfo.Version becomes 305, which must
        ' equal the CODE file's AppVer.
        AppInfo.Name = AppName & " Ver." & Format(MajorVersion) & "." & Format(MinorVersion, "00")
        AppInfo.Version = MajorVersion * 100 + MinorVersion
        AppInfo.Revision = Revision
        AppInfo.OptionExist = OptionExist
        AppInfo.AppPath = AppPath
        CodeFile = AppPath
        ' Adds a backslash only when one is missing. AppPath "C:\App" with AppID 12 gives
        ' "C:\App\12.code".
        If Not Right(CodeFile, 1) = "\" Then CodeFile = CodeFile & "\"
        CodeFile = CodeFile & AppID & ".code"
        ' Resets both option tables to a single unused slot 0. Both lists are 1-based, and a later
        ' ScnpHaspCodeSetOptionName or ScnpHaspCodeCheckOption depends on these arrays existing.
        HaspCodeOptionCount = 0
        ReDim HaspCodeOptionID(HaspCodeOptionCount)
        ReDim appOptions(0)
        ScnpHaspCodeSetAppInfo = OK
        If OK Then ScnpHaspCodeSetAppInfo = ClientDll.SetAppInfoRetCode
    End Function

    'このアプリがサポートするオプションを追加します
    '   OptionID                ：   オプションID
    '   OptionName              ：   オプション名称（ライセンスエラーときに表示されるメッセージ）
    '   OptionKind              ：   the licence service's; HASP does not use it
    Friend Shared Function ScnpHaspCodeSetOptionName(ByVal OptionID As Long, ByVal OptionName As String, ByVal OptionKind As Integer) As Boolean
        ' Adds the option to appOptions. It returns False without adding anything when the same ID
        ' is already registered, and only reaches True after appending.
        Dim OK As Boolean = False
        For intI As Integer = 1 To appOptions.Length - 1
            If appOptions(intI).appOptionID = OptionID Then Exit Function
        Next
        ' Grows the array by one and writes into the new last slot, so options keep the order in
        ' which they were registered.
        ReDim Preserve appOptions(appOptions.Length)
        appOptions(appOptions.Length - 1).appOptionID = OptionID
        appOptions(appOptions.Length - 1).appOptionName = OptionName
        OK = True
        ScnpHaspCodeSetOptionName = OK
    End Function

    'ライセンス認証を行います
    Friend Shared Function ScnpHaspCodeGetLicense(Optional ByVal SilentOption As Boolean = False) As Boolean
        ' Runs the whole licence check. The key is read first, then the CODE file, and the two are
        ' cross-checked against AppInfo. Only when all of this succeeds are the shared user,
        ' expiry, licence-form and option fields overwritten. Each failure shows its own message
        ' unless SilentOption is set, and returns False.
        ScnpHaspCodeGetLicense = False
        Dim OK As Boolean = False, HaspErrorCode As Short = 0
        OK = False
        If Not AccessHasp(SilentOption, HaspErrorCode) Then
            If Not SilentOption Then
                ' A code of 0 means the key was not read because of an exception, so the message
                ' leaves out the error number.
                If HaspErrorCode = 0 Then
                    MsgBox("『" & AppInfo.Name & "』を起動するための適切な HASPプロテクト が見つかりません！！！", MsgBoxStyle.Exclamation, AppInfo.Name)
                Else
                    MsgBox("HASPエラー: " & HaspErrorCode & vbCrLf & vbCrLf & "『" & AppInfo.Name & "』を起動するための適切な HASPプロテクト が見つかりません！！！", MsgBoxStyle.Exclamation, AppInfo.Name)
                End If
            End If
        Else
            ' A user-specific file named "<path>.<UserID>" takes priority over the plain CODE file
            ' when it exists. Dir returns an empty string when nothing matches.
            If Not Dir(CodeFile & "." & Trim(stcHaspData.UserID), FileAttribute.Normal) = "" Then
                CodeFile = CodeFile & "." & Trim(stcHaspData.UserID)
            End If
            If Not AccessCodeFile(CodeFile) Then
                If Not SilentOption Then MsgBox("『" & AppInfo.Name & "』を起動するための適切な CODEファイル が見つかりません！！！", MsgBoxStyle.Exclamation, AppInfo.Name)
            Else
                ' The last-run revision is read from the user's registry settings, with "0" as the
                ' default. It is overwritten with the current revision once the check passes.
                stcCodeData.LastRunRev = CShort(GetSetting("ソフトウェアセンター", AppInfo.Name, "LR", "0"))
                Dim CodeTest As Boolean = False
                ' The CODE file and the key must hold the same trimmed user ID and name and the
                ' same application ID. That ID must equal AppInfo.ID, and the file's AppVer must
                ' equal AppInfo.Version, so a file made for 3.05 fails under 3.06.
                If Trim(stcCodeData.UserID) = Trim(stcHaspData.UserID) AndAlso _
                    Trim(stcCodeData.UserName) = Trim(stcHaspData.UserName) AndAlso _
                    stcCodeData.AppID = stcHaspData.AppID AndAlso _
                    AppInfo.ID = stcCodeData.AppID AndAlso _
                    AppInfo.ID = stcHaspData.AppID AndAlso _
                    AppInfo.Version = stcCodeData.AppVer Then

                    CodeTest = True
                End If
                If Not CodeTest Then
                    If Not SilentOption Then MsgBox("『" & AppInfo.Name & "』を起動するための適切な CODEファイル または HASPプロテクト が見つかりません！！！", MsgBoxStyle.Exclamation, AppInfo.Name)
                Else
                    stcCodeData.LastRunRev = CShort(AppInfo.Revision)
                    SaveSetting("ソフトウェアセンター", AppInfo.Name, "LR", CStr(stcCodeData.LastRunRev))
                    ' Copies the licensed option IDs 1 to n from the CODE file into the table that
                    ' ScnpHaspCodeCheckOption searches.
                    HaspCodeOptionCount = UBound(stcCodeData.OptionIDs)
                    ReDim HaspCodeOptionID(HaspCodeOptionCount)
                    For intI As Integer = 1 To HaspCodeOptionCount
                        HaspCodeOptionID(intI) = stcCodeData.OptionIDs(intI)
                    Next
                    UserName = Trim(stcCodeData.UserName)
                    UserID = Trim(stcCodeData.UserID)
                    ExpirationDate = stcCodeData.ExpirationDate
                    LicenseForm = stcCodeData.LicenseForm

                    OK = True
                End If
            End If
        End If
        ScnpHaspCodeGetLicense = OK
        Exit Function
    End Function
    ''' <summary>
    ''' Always returns True and does nothing else. AccessHasp has already logged out of the key by
    ''' the time a licence check returns.
    ''' </summary>
    Friend Shared Function scnpReleaceLIcense(Optional ByVal SilentOption As Boolean = False) As Boolean
        Dim OK As Boolean = True
        scnpReleaceLIcense = OK
    End Function

    ''' <summary>
    ''' Returns True only for an option ID granted by the last successful licence check. With MsgFlg
    ''' set, a refusal also shows a message that names the option when it was registered.
    ''' </summary>
    Friend Shared Function ScnpHaspCodeCheckOption(ByVal OptionID As Integer, Optional ByVal MsgFlg As Boolean = False) As Boolean
        Dim intI As Integer
        ' Searches from the top down. When nothing matches, the For loop leaves intI at 0: a count
        ' of 3 steps through 3, 2, 1 and then 0. A count of 0 skips the loop and also leaves intI
        ' at 0.
        For intI = HaspCodeOptionCount To 1 Step -1
            If HaspCodeOptionID(intI) = OptionID Then Exit For
        Next
        ScnpHaspCodeCheckOption = (intI > 0)
        If MsgFlg And Not ScnpHaspCodeCheckOption Then
            Dim optionName As String = ""
            For intI = 1 To appOptions.Length - 1
                If appOptions(intI).appOptionID = OptionID Then
                    optionName = appOptions(intI).appOptionName
                    Exit For
                End If
            Next
            ' An option never registered through ScnpHaspCodeSetOptionName has no name to show, so
            ' the generic message is used.
            If optionName = "" Then
                MessageBox.Show("取得しているライセンスでは、このオプションはご利用できません！！！", _
                        AppInfo.Name, _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)
            Else
                MessageBox.Show("取得しているライセンスでは 『 " & optionName & " 』 をご利用できません！！！", _
                        AppInfo.Name, _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the trimmed user name from the CODE file after a successful licence check. Before
    ''' one, it returns whatever UserName holds, which starts as Nothing.
    ''' </summary>
    Friend shared Function HaspCodeGetUserName() As String
        HaspCodeGetUserName = UserName
    End Function

    Friend shared Function HaspCodeGetUserID() As String
        HaspCodeGetUserID = UserID
    End Function
    ''' <summary>
    ''' Returns the expiry date read from the CODE file. ScnpHaspCodeGetLicense does not compare it
    ''' with today's date.
    ''' </summary>
    Friend Shared Function HaspCodeGetExpirationDate() As Date
        HaspCodeGetExpirationDate = ExpirationDate
    End Function
    ''' <summary>
    ''' True only when the CODE file's licence-form value is 2.
    ''' </summary>
    Friend Shared Function HaspCodeIsDemo() As Boolean
        If LicenseForm = 2 Then HaspCodeIsDemo = True Else HaspCodeIsDemo = False
    End Function
    ''' <summary>
    ''' True only when the CODE file's licence-form value is 4. Format-100 files always give 0.
    ''' </summary>
    Friend Shared Function HaspCodeIsLimited() As Boolean
        If LicenseForm = 4 Then HaspCodeIsLimited = True Else HaspCodeIsLimited = False
    End Function
End Class
