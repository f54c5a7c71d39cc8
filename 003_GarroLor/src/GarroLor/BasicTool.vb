' Keeps the add-in's per-user settings, fixed lookup lists, message boxes, a progress gauge window
' and feature switches in one shared class. Settings live in an XML file under the roaming
' application-data folder and are held in a DataInfo record. Every settings property first calls
' InitialSetDataInfo, which writes a default file on first use or reloads the existing one.
' Getters then reread the file, and setters change CurrentDataInfo and rewrite the whole record,
' so the disk copy is the single source of truth. The gauge routines share static form and
' name/value arrays, and are meant to be called in order: GaugeShow, then GaugePercent repeatedly,
' then GaugeClose.
Option Strict Off
Option Explicit On

Imports SCLib4
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace GarroLor
''' <summary>
''' Every member is Shared, so the class works as a process-wide holder. CurrentDataInfo only
''' mirrors the last record read from or written for disk. It is never the authority for a setting.
''' </summary>
Public Class BasicTool


    ''' <summary>
    ''' Filled by ReloadDataInfo or LoadDataInfo, both reached through InitialSetDataInfo. Setters
    ''' change this object and then save all of it. It must be refreshed just before a change, or a
    ''' stale copy would overwrite values another caller saved in the meantime.
    ''' </summary>
    Private Shared CurrentDataInfo As DataInfo

    Public Const ArchicadAddonFlag As Boolean = True
    Public Const SIRBIMFlag As Boolean = True
    ''' <summary>
    ''' Derived from SIRBIMFlag, so the two flags can never both be True. With SIRBIMFlag set to
    ''' True, this one is False.
    ''' </summary>
    Public Const BIStructureFlag As Boolean = Not SIRBIMFlag
    ''' <summary>
    ''' Holds the same folder text that is typed out again in DataInfoFileName, InitialSetDataInfo
    ''' and MyWork. These copies must change together, or settings and work files end up in
    ''' different folders.
    ''' </summary>
    Friend Const DataFolderName As String = "SSCSIRBIMv1"
    Friend Const ProductTitle As String = "SIRBIM 連携 for Archicad 26"
    Public Const SystemHead As String = "SIRBIM"
    Friend Const DatabaseExtension As String = ".sirDB"
    Friend Const SystemExtension As String = ".sirSys"
    Friend Shared InitDone As Boolean

    Friend Const MaxEntryCount As Integer = 99
    Friend Const MaxLabelCount As Integer = 99
    ''' <summary>
    ''' The upper clamp for gauge percentages in GaugePicttureBoxRefrash and GaugePercent. Values
    ''' above it are drawn as this value in the label.
    ''' </summary>
    Friend Const MaxPercent As Integer = 100
    Friend Const DefaultWaitMs As Double = 2000
    Friend Const DefaultTextWidth As Integer = 40
    Friend Const IconSize As Integer = 32
    Friend Const GridSpacing As Integer = 8
    ''' <summary>
    ''' Result of the Database Read*/Write* functions when they succeed (Database.GetErrorMsg: 0 = 正常).
    ''' </summary>
    Public Const C_ERR_NO_ERROR As Integer = 0

    ''' <summary>
    ''' Fixed at type initialisation from the roaming application-data folder. Its folder part must
    ''' match the folder that InitialSetDataInfo creates, because LoadDataInfo opens this path with
    ''' FileMode.Open.
    ''' </summary>
    Private Shared DataInfoFileName As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\SSCSIRBIMv1\Data.Info.AC26.xml"


    Public Shared ReadOnly Property SystemVersion As String
        Get
            ' Reads the version of the entry assembly, not of this library, so the text reflects
            ' the host executable.
            Dim AsmName = System.Reflection.Assembly.GetEntryAssembly.GetName.Version
            Return AsmName.Major.ToString("0") & "." & AsmName.Minor.ToString("00") & "[Rev." & AsmName.Revision.ToString("0") & "]"
        End Get
    End Property

    Public Shared Property ScnpHaspUserName As String
        Get
            ' Makes sure the file exists and is loaded, then rereads it. The value returned is
            ' what is on disk, not what is in CurrentDataInfo.
            InitialSetDataInfo()
            Dim Str As String = LoadDataInfo.ScnpHaspUserName
            ' Nothing and an empty string both fall back to the current user's name from My.User.
            ' The fallback is returned but not saved, so the file keeps the empty value.
            If Str Is Nothing Or Str = "" Then
                Str = My.User.Name
            End If
            Return Str
        End Get
        Set(value As String)
            ' Loads the latest record before changing one field. Because SaveDataInfo writes the
            ' whole object, this keeps every other saved setting unchanged.
            InitialSetDataInfo()
            CurrentDataInfo.ScnpHaspUserName = value
            SaveDataInfo(CurrentDataInfo)
        End Set
    End Property
    Public Shared Sub DbErrorMessageShowDialog(FormText As String, ErrorMessage As List(Of String))
        Dim buf As String = ""
        buf = "データアクセスに失敗しました！！！" & vbNewLine & vbNewLine
        For i As Integer = 0 To ErrorMessage.Count - 1
            buf = buf & "　・" & ErrorMessage(i)
            If i < ErrorMessage.Count - 1 Then
                buf = buf & vbNewLine
            End If
        Next
        MessageBox.Show(buf, FormText, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub


    Friend Shared Function GetRebarDiameters(Optional blnNullVisible As Boolean = False) As List(Of String)
        Dim l As New List(Of String)
        ' When blnNullVisible is True, an empty string is put first so callers can offer a blank
        ' choice. The 12 diameters follow in ascending order, giving 13 items in that case.
        If blnNullVisible Then l.Add("")
        l.AddRange({"D10", "D13", "D16", "D19", "D22", "D25", "D29", "D32", "D35", "D38", "D41", "D51"})
        Return l
    End Function
    Friend Shared Function GetSteelGrades(Optional blnNullVisible As Boolean = False) As List(Of String)
        Dim l As New List(Of String)
        If blnNullVisible Then l.Add("")
        ' 25 grade names in a fixed order, after an optional leading empty entry. Callers that
        ' store an index rather than the text depend on this order.
        l.AddRange({"SR235", "SRR235", "SR295", "SD235", "SDR235", "SD295", "SD295A", "SD295B", "SDR295",
                    "SD345", "SDR345", "SD390", "SD490", "SD590", "SD590A", "SD590B", "SD685", "SD685A", "SD685B", "SD685R", "SR785", "SD785R",
                    "SPR1", "SPR2", "SPR3"})

        Return l
    End Function

    Public Shared Property MainOwnerForm As Form

    Friend Shared Property JobName() As String
        Get
            InitialSetDataInfo()
            ' Reads the file a second time after InitialSetDataInfo has loaded it. Either way, the
            ' returned value comes from disk.
            Return LoadDataInfo.JobName
        End Get
        Set(ByVal value As String)
            InitialSetDataInfo()
            CurrentDataInfo.JobName = value
            SaveDataInfo(CurrentDataInfo)
        End Set
    End Property

    Public Shared Property JobFile() As String
        Get
            InitialSetDataInfo()
            Return LoadDataInfo.JobFile
        End Get
        Set(ByVal value As String)
            InitialSetDataInfo()
            CurrentDataInfo.JobFile = value
            SaveDataInfo(CurrentDataInfo)
        End Set
    End Property

    Friend Shared Property DataPath() As String
        Get
            InitialSetDataInfo()
            ' A missing or empty value takes the fallback under the user's Documents folder. A trailing
            ' backslash is always added, so callers can append a file name directly.
            Dim Path As String = LoadDataInfo.DataPath
            If String.IsNullOrEmpty(Path) Then
                Path = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\SIRBIM\Data\"
            End If
            If Not Path.EndsWith("\") Then
                Path = Path & "\"
            End If
            Return Path
        End Get
        Set(ByVal value As String)
            InitialSetDataInfo()
            ' Stores the value exactly as given. The trailing backslash and the Documents fallback
            ' are applied only when the getter reads it, so the file may hold a path without one.
            CurrentDataInfo.DataPath = value
            SaveDataInfo(CurrentDataInfo)
        End Set
    End Property

    Friend Shared Property TableFile() As String
        Get
            InitialSetDataInfo()
            Dim File As String = LoadDataInfo.TableFile
            ' Under VB string comparison, Nothing also equals "", so a missing element takes the
            ' fallback as well. Unlike DataPath, the result is a file name, so no trailing
            ' backslash is added.
            If (File = "") Then
                File = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                If Not File.EndsWith("\") Then
                    File = File & "\"
                End If
                ' The fallback is a file named Default plus SystemExtension, inside a Table folder
                ' under the user's Documents folder. Nothing here checks that the file exists.
                File = File & "SIRBIM1\Table\Default" & SystemExtension
            End If
            Return File
        End Get
        Set(ByVal value As String)
            InitialSetDataInfo()
            CurrentDataInfo.TableFile = value
            SaveDataInfo(CurrentDataInfo)
        End Set
    End Property

    Public Shared ReadOnly Property ExecutiveFullpath As String
        Get
            Dim path As String = Application.StartupPath
            ' The match ignores case, and only the first "\MAIN" counts. A start-up folder below
            ' such a folder is redirected to a sibling BIN folder.
            If path.ToUpper.Contains("\MAIN") Then
                ' InStr is 1-based, so Left keeps the backslash before MAIN. For
                ' "C:\App\Main\Debug", Index is 7, Left gives "C:\App\" and the result is
                ' "C:\App\BIN\".
                Dim Index As Integer = InStr(path.ToUpper, "\MAIN")
                path = Left(path, Index) + "BIN\"
            End If
            ' Makes sure the path ends with a separator whether or not it was redirected, so
            ' callers can append file names directly.
            If (Right(path, 1) <> "\") Then path = path + "\"
            Return path
        End Get
    End Property


    Friend Shared Property AreaFlag() As Short
        Get
            InitialSetDataInfo()
            Return LoadDataInfo.AreaFlag
        End Get
        Set(ByVal value As Short)
            InitialSetDataInfo()
            CurrentDataInfo.AreaFlag = value
            SaveDataInfo(CurrentDataInfo)
        End Set
    End Property

    ''' <summary>
    ''' Maps a number from 1 to 13 onto one on/off field of the record. Any other number returns 0,
    ''' which looks the same as an "off" value, so an out-of-range index isn't reported.
    ''' </summary>
    Friend Shared Function GetBuzaiOnOff(ByVal InfoNum As Integer) As Short
        InitialSetDataInfo()
        Dim Info As DataInfo = LoadDataInfo()
        Select Case InfoNum
            Case 1
                Return Info.BuzaiOnOffFFF
            Case 2
                Return Info.BuzaiOnOffKUI
            Case 3
                Return Info.BuzaiOnOffKisoKuiGroup
            Case 4
                Return Info.BuzaiOnOffNNN
            Case 5
                Return Info.BuzaiOnOffFCC
            Case 6
                Return Info.BuzaiOnOffCCC
            Case 7
                Return Info.BuzaiOnOffPPP
            Case 8
                Return Info.BuzaiOnOffGGG
            Case 9
                Return Info.BuzaiOnOffBBB
            Case 10
                Return Info.BuzaiOnOffWWW
            Case 11
                Return Info.BuzaiOnOffWWO
            Case 12
                Return Info.BuzaiOnOffVVV
            Case 13
                Return Info.BuzaiOnOffSSS
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Uses the same 1–13 numbering as GetBuzaiOnOff, and the two must stay in step. An unknown
    ''' number changes nothing, but the file is still rewritten.
    ''' </summary>
    Friend Shared Sub SetBuzaiOnOff(ByVal InfoNum As Integer, ByVal value As Short)
        InitialSetDataInfo()
        Select Case InfoNum
            Case 1
                CurrentDataInfo.BuzaiOnOffFFF = value
            Case 2
                CurrentDataInfo.BuzaiOnOffKUI = value
            Case 3
                CurrentDataInfo.BuzaiOnOffKisoKuiGroup = value
            Case 4
                CurrentDataInfo.BuzaiOnOffNNN = value
            Case 5
                CurrentDataInfo.BuzaiOnOffFCC = value
            Case 6
                CurrentDataInfo.BuzaiOnOffCCC = value
            Case 7
                CurrentDataInfo.BuzaiOnOffPPP = value
            Case 8
                CurrentDataInfo.BuzaiOnOffGGG = value
            Case 9
                CurrentDataInfo.BuzaiOnOffBBB = value
            Case 10
                CurrentDataInfo.BuzaiOnOffWWW = value
            Case 11
                CurrentDataInfo.BuzaiOnOffWWO = value
            Case 12
                CurrentDataInfo.BuzaiOnOffVVV = value
            Case 13
                CurrentDataInfo.BuzaiOnOffSSS = value
        End Select
        ' Saves even when no case matched. This rewrites the file with the freshly loaded values.
        SaveDataInfo(CurrentDataInfo)
    End Sub

    Friend Shared Property DeleteFlag() As Short
        Get
            InitialSetDataInfo()
            Return LoadDataInfo.DeleteFlag
        End Get
        Set(ByVal value As Short)
            InitialSetDataInfo()
            CurrentDataInfo.DeleteFlag = value
            SaveDataInfo(CurrentDataInfo)
        End Set
    End Property

    Friend Shared Property RemakeFloor() As Short
        Get
            InitialSetDataInfo()
            Return LoadDataInfo.RemakeFloor
        End Get
        Set(ByVal value As Short)
            InitialSetDataInfo()
            CurrentDataInfo.RemakeFloor = value
            SaveDataInfo(CurrentDataInfo)
        End Set
    End Property

    Friend Shared Property MakeGrid() As Short
        Get
            InitialSetDataInfo()
            Return LoadDataInfo.MakeGrid
        End Get
        Set(ByVal value As Short)
            InitialSetDataInfo()
            CurrentDataInfo.MakeGrid = value
            SaveDataInfo(CurrentDataInfo)
        End Set
    End Property

    Friend Shared Property OriginFlag() As Short
        Get
            InitialSetDataInfo()
            Return LoadDataInfo.OriginFlag
        End Get
        Set(ByVal value As Short)
            InitialSetDataInfo()
            CurrentDataInfo.OriginFlag = value
            SaveDataInfo(CurrentDataInfo)
        End Set
    End Property

    ''' <summary>
    ''' The default is 500 from ReloadDataInfo. Files written before this field existed deserialize
    ''' it as 0, because XmlSerializer leaves missing elements at the type default.
    ''' </summary>
    Friend Shared Property ConvSetFormWidth() As Integer
        Get
            InitialSetDataInfo()
            Return LoadDataInfo.ConvSetFormWidth
        End Get
        Set(ByVal value As Integer)
            InitialSetDataInfo()
            CurrentDataInfo.ConvSetFormWidth = value
            SaveDataInfo(CurrentDataInfo)
        End Set
    End Property

    Friend Shared Property RebarFlag() As Short
        Get
            InitialSetDataInfo()
            Return LoadDataInfo.RebarFlag
        End Get
        Set(ByVal value As Short)
            InitialSetDataInfo()
            CurrentDataInfo.RebarFlag = value
            SaveDataInfo(CurrentDataInfo)
        End Set
    End Property

    Friend Shared Property RebarAreaFlag() As Short
        Get
            InitialSetDataInfo()
            Return LoadDataInfo.RebarAreaFlag
        End Get
        Set(ByVal value As Short)
            InitialSetDataInfo()
            CurrentDataInfo.RebarAreaFlag = value
            SaveDataInfo(CurrentDataInfo)
        End Set
    End Property

    ''' <summary>
    ''' The numbering here is 1=CCC, 2=GGG, 3=BBB, 4=FFF. This differs from GetBuzaiOnOff, where FFF
    ''' is 1. Any other number returns 0.
    ''' </summary>
    Friend Shared Function GetRebarBuzaiFlag(ByVal InfoNum As Integer) As Short
        InitialSetDataInfo()
        Dim Info As DataInfo = LoadDataInfo()
        Select Case InfoNum
            Case 1
                Return Info.RebarBuzaiFlagCCC
            Case 2
                Return Info.RebarBuzaiFlagGGG
            Case 3
                Return Info.RebarBuzaiFlagBBB
            Case 4
                Return Info.RebarBuzaiFlagFFF
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Uses the same 1–4 numbering as GetRebarBuzaiFlag. Unknown numbers still cause a save.
    ''' </summary>
    Friend Shared Sub SetRebarBuzaiFlag(ByVal InfoNum As Integer, ByVal value As Short)
        InitialSetDataInfo()
        Select Case InfoNum
            Case 1
                CurrentDataInfo.RebarBuzaiFlagCCC = value
            Case 2
                CurrentDataInfo.RebarBuzaiFlagGGG = value
            Case 3
                CurrentDataInfo.RebarBuzaiFlagBBB = value
            Case 4
                CurrentDataInfo.RebarBuzaiFlagFFF = value
        End Select
        SaveDataInfo(CurrentDataInfo)
    End Sub

    ''' <summary>
    ''' Uses the same 1–4 order as GetRebarBuzaiFlag. New records default every entry to 6, and
    ''' unknown numbers return 0.
    ''' </summary>
    Friend Shared Function GetRebarKakusu(ByVal InfoNum As Integer) As Short
        InitialSetDataInfo()
        Dim Info As DataInfo = LoadDataInfo()
        Select Case InfoNum
            Case 1
                Return Info.RebarKakusuCCC
            Case 2
                Return Info.RebarKakusuGGG
            Case 3
                Return Info.RebarKakusuBBB
            Case 4
                Return Info.RebarKakusuFFF
        End Select
        Return 0
    End Function

    Friend Shared Sub SetRebarKakusu(ByVal InfoNum As Integer, ByVal value As Short)
        InitialSetDataInfo()
        Select Case InfoNum
            Case 1
                CurrentDataInfo.RebarKakusuCCC = value
            Case 2
                CurrentDataInfo.RebarKakusuGGG = value
            Case 3
                CurrentDataInfo.RebarKakusuBBB = value
            Case 4
                CurrentDataInfo.RebarKakusuFFF = value
        End Select
        SaveDataInfo(CurrentDataInfo)
    End Sub

    Friend Shared Property RebarBeamAnchor() As Short
        Get
            InitialSetDataInfo()
            Return LoadDataInfo.RebarBeamAnchor
        End Get
        Set(ByVal value As Short)
            InitialSetDataInfo()
            CurrentDataInfo.RebarBeamAnchor = value
            SaveDataInfo(CurrentDataInfo)
        End Set
    End Property

    Public Shared ReadOnly Property SoftwareCenterFlag As Boolean
        Get
            Dim blnFlag As Boolean = False
            ' Reads a fixed value under the current user's registry hive. If the key or value is
            ' absent, the default Nothing is returned.
            Dim Temp As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Software Center Inc.\BIStructure1", "SoftwareCenter", Nothing)
            If Not (Temp Is Nothing) Then
                ' CBool accepts numbers and "True"/"False" text. Other stored text makes the
                ' conversion throw, and the exception reaches the caller. The registry is read
                ' again on every access.
                blnFlag = CBool(Temp)
            End If
            Return blnFlag
        End Get
    End Property

    Public Shared Function ExtractCAB(ByVal CabFile As String, ByVal OutputPath As String) As Boolean
        Return True
    End Function

    Public Shared ReadOnly Property MyWork As String
        Get
            ' Builds the path on each read under the system temp folder, with a trailing
            ' backslash.
            Dim c As String = Path.GetTempPath() & "SSCSIRBIMv1\"
            ' CreateDirectory does nothing when the folder already exists, so reading this
            ' property repeatedly is harmless.
            My.Computer.FileSystem.CreateDirectory(c)
            Return c
        End Get
    End Property

    Public Shared Sub WarningMessage(ByVal Title As String, ByVal Message As String)
        MessageBox.Show(Message, Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Public Shared ReadOnly Property SourceFlag As Boolean
        Get
            ' True only while a debugger is attached to the process. Nothing else in the shown
            ' code sets it.
            If System.Diagnostics.Debugger.IsAttached Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Builds the default record and also replaces CurrentDataInfo with it. It doesn't write
    ''' anything; InitialSetDataInfo saves the result.
    ''' </summary>
    Private Shared Function ReloadDataInfo() As DataInfo
        Dim DI As DataInfo = New DataInfo
        With DI
            .JobName = ""
            .JobFile = ""
            .DataPath = ""
            .TableFile = ""
            .ScnpHaspUserName = ""

            ' The defaults are: all text empty; AreaFlag, OriginFlag, RebarFlag and RebarAreaFlag
            ' set to 0; every on/off and rebar-member flag set to 1; the form width set to 500;
            ' each Kakusu set to 6.
            .AreaFlag = 0
            .BuzaiOnOffFFF = 1
            .BuzaiOnOffKUI = 1
            .BuzaiOnOffKisoKuiGroup = 1
            .BuzaiOnOffNNN = 1
            .BuzaiOnOffFCC = 1
            .BuzaiOnOffCCC = 1
            .BuzaiOnOffPPP = 1
            .BuzaiOnOffGGG = 1
            .BuzaiOnOffBBB = 1
            .BuzaiOnOffWWW = 1
            .BuzaiOnOffWWO = 1
            .BuzaiOnOffVVV = 1
            .BuzaiOnOffSSS = 1

            .DeleteFlag = 1
            .RemakeFloor = 1
            .MakeGrid = 1
            .OriginFlag = 0
            .ConvSetFormWidth = 500

            .RebarFlag = 0
            .RebarAreaFlag = 0
            .RebarBuzaiFlagCCC = 1
            .RebarBuzaiFlagGGG = 1
            .RebarBuzaiFlagBBB = 1
            .RebarBuzaiFlagFFF = 1

            .RebarKakusuCCC = 6
            .RebarKakusuGGG = 6
            .RebarKakusuBBB = 6
            .RebarKakusuFFF = 6
            .RebarBeamAnchor = 1
        End With
        ' Setting the cache here means setters called right after first-time creation change the
        ' default record, not Nothing.
        CurrentDataInfo = DI
        Return CurrentDataInfo
    End Function

    ''' <summary>
    ''' Deserializes the whole file into a new DataInfo, returns it and caches it in
    ''' CurrentDataInfo. If the XML is malformed, Deserialize throws and the error goes to the
    ''' caller.
    ''' </summary>
    Private Shared Function LoadDataInfo() As DataInfo
        Dim serializer As New XmlSerializer(GetType(DataInfo))
        ' FileMode.Open requires the file to exist already. InitialSetDataInfo makes sure of this
        ' before any caller gets here.
        Dim reader As New FileStream(DataInfoFileName, FileMode.Open)
        LoadDataInfo = CType(serializer.Deserialize(reader), DataInfo)
        ' The cache is updated before the stream is closed. Later setters change this freshly read
        ' object.
        CurrentDataInfo = LoadDataInfo
        reader.Close()
    End Function

    ''' <summary>
    ''' Every property and Get/Set method calls this first. On first use it creates the folder and
    ''' writes the defaults; after that it reloads the file. Either way, CurrentDataInfo is filled
    ''' afterwards.
    ''' </summary>
    Private Shared Sub InitialSetDataInfo()
        Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\SSCSIRBIMv1\"
        If Not My.Computer.FileSystem.FileExists(DataInfoFileName) Then
            My.Computer.FileSystem.CreateDirectory(folder)
            Dim NewInfo As New DataInfo
            ' ReloadDataInfo fills CurrentDataInfo, and its result is written at once. The
            ' following LoadDataInfo call in a getter can then open the file.
            SaveDataInfo(ReloadDataInfo())
        Else
            LoadDataInfo()
        End If
    End Sub

    ''' <summary>
    ''' Writes the given record over the settings file. XmlSerializer emits each public field as an
    ''' element.
    ''' </summary>
    Private Shared Sub SaveDataInfo(ByVal value As DataInfo)
        Dim serializer As New XmlSerializer(GetType(DataInfo))
        ' FileMode.Create truncates an existing file. A shorter record therefore leaves no
        ' leftover bytes from the previous contents.
        Dim writer As New FileStream(DataInfoFileName, FileMode.Create)
        serializer.Serialize(writer, value)
        writer.Close()
    End Sub

    ''' <summary>
    ''' The serialized settings record. XmlSerializer needs these public fields and the implicit
    ''' parameterless constructor. Renaming a field makes older files lose that value. A newly added
    ''' field reads back as 0 or Nothing, not as the ReloadDataInfo default.
    ''' </summary>
    Public Class DataInfo
        Public JobName As String
        Public JobFile As String
        Public DataPath As String
        Public TableFile As String
        Public ScnpHaspUserName As String
        Public AreaFlag As Short
        Public BuzaiOnOffFFF As Short
        Public BuzaiOnOffKUI As Short
        Public BuzaiOnOffKisoKuiGroup As Short
        Public BuzaiOnOffNNN As Short
        Public BuzaiOnOffFCC As Short
        Public BuzaiOnOffCCC As Short
        Public BuzaiOnOffPPP As Short
        Public BuzaiOnOffGGG As Short
        Public BuzaiOnOffBBB As Short
        Public BuzaiOnOffWWW As Short
        Public BuzaiOnOffWWO As Short
        Public BuzaiOnOffVVV As Short
        Public BuzaiOnOffSSS As Short
        Public DeleteFlag As Short
        Public RemakeFloor As Short
        Public MakeGrid As Short
        Public OriginFlag As Short
        Public ConvSetFormWidth As Integer
        Public RebarFlag As Short
        Public RebarAreaFlag As Short
        Public RebarBuzaiFlagCCC As Short
        Public RebarBuzaiFlagGGG As Short
        Public RebarBuzaiFlagBBB As Short
        Public RebarBuzaiFlagFFF As Short
        Public RebarKakusuCCC As Short
        Public RebarKakusuGGG As Short
        Public RebarKakusuBBB As Short
        Public RebarKakusuFFF As Short
        Public RebarBeamAnchor As Short
    End Class

    ''' <summary>
    ''' A borderless progress window whose bars and labels are painted into the bitmap of a
    ''' PictureBox. The state lives in shared fields, so only one gauge window exists at a time.
    ''' </summary>
    Public Class GaugeProgress
        Friend Const cGaugeBorderLine As Integer = 5
        Friend Const cGaugeFont As String = "Meiryo UI"
        Friend Const cGaugeFontSize As Single = 9

        Friend Const cWidth As Integer = 300
        Friend Const cHeight As Integer = 38
        Private Const cGaugeTextWidth As Integer = 60
        Private Const cGaugeRowCount As Integer = 15
        Private Const cGaugeDotSize As Integer = 6
        Private Const cGaugeMargin As Integer = 2

        ''' <summary>
        ''' Created lazily by the show routines and set back to Nothing by GaugeClose. The other
        ''' routines exit quietly while it is Nothing.
        ''' </summary>
        Public Shared GaugeForm As Form

        Friend Shared Gauge As PictureBox
        ''' <summary>
        ''' NameList and ValueList are filled from index 1 to match the caller's 1-based txt array;
        ''' index 0 is unused. GaugePercent finds a stage by comparing its text with these names.
        ''' </summary>
        Private Shared NameList() As String
        Private Shared ValueList() As Integer

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Lays out one PictureBox per entry of txt(1..UBound). The boxes fill columns of Row
        ''' gauges each. The TabIndex of each box records its position, which
        ''' GaugePicttureBoxRefrash uses to find the matching data.
        ''' </summary>
        Public Shared Sub GaugeShow_old(ByVal txt() As String, Optional ByVal OwnerForm As Form = Nothing, Optional Row As Integer = cGaugeRowCount)
            Dim GaugeMargineH As Integer = cGaugeMargin
            Dim Gauges() As PictureBox
            Dim Col As Integer
            Dim intNum As Integer = Row

            'ゲージウィンドウの作成
            Dim Point As Drawing.Point
            Dim FormWidth As Integer

            Dim Cnt As Integer
            Dim GaugeNum As Integer
            Dim Start As Integer
            ' txt(0) is ignored. An array with only index 0 gives Cnt 0, and no window is created.
            Cnt = UBound(txt)
            If Cnt > 0 Then
                GaugeForm = New Form
                GaugeForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                GaugeForm.Margin = New System.Windows.Forms.Padding(0)
                GaugeForm.Padding = New System.Windows.Forms.Padding(0)
                GaugeForm.Visible = False
                ReDim Gauges(Cnt)
                ReDim NameList(Cnt)

                ' With Cnt 20 and Row 15: Start is 15 and Col is 2. The height is 38*15+2*14=598,
                ' the width is 300*2+5=605, and the form becomes 615 by 608.
                If Cnt > intNum Then
                    Start = intNum
                    Col = Cnt \ intNum
                    GaugeNum = cHeight * Start + GaugeMargineH * (Start - 1)
                    If (Cnt Mod intNum) > 0 Then
                        Col = Col + 1
                    End If
                    FormWidth = cWidth * Col + cGaugeBorderLine * (Col - 1)
                Else
                    Start = Cnt
                    Col = 1
                    GaugeNum = cHeight * Start + GaugeMargineH * (Start - 1)
                    FormWidth = cWidth
                End If

                ' A single gauge makes the form exactly one gauge in size, with no 10-pixel
                ' surround. The box is also placed at 0,0 further down.
                If Cnt = 1 Then
                    Point = New Drawing.Point With {.X = cWidth, .Y = cHeight}
                    GaugeForm.Size = New Size(Point)
                Else
                    Point = New Drawing.Point With {.X = FormWidth + 10, .Y = GaugeNum + 10}
                    GaugeForm.Size = New Size(Point)
                End If
                GaugeForm.StartPosition = FormStartPosition.Manual

                ' The form is centred on the primary screen, or on the owner's bounds. Option
                ' Strict Off lets the Double result of / narrow to Integer, rounding halves to
                ' even.
                If OwnerForm Is Nothing Then
                    GaugeForm.Left = (Screen.PrimaryScreen.Bounds.Width - FormWidth) / 2
                    GaugeForm.Top = (Screen.PrimaryScreen.Bounds.Height - GaugeNum) / 2
                Else
                    GaugeForm.Left = OwnerForm.Left + (OwnerForm.Width - FormWidth) / 2
                    GaugeForm.Top = OwnerForm.Top + (OwnerForm.Height - GaugeNum) / 2
                End If

                GaugeForm.SuspendLayout()
                If GaugeForm.Controls.Find("Gauge", False).Length = 0 Then
                    Dim y As Integer
                    Dim x As Integer
                    ' Works out the row (Start) and column for box i. A remainder of 0 means the
                    ' last row of the previous column. For example, with Row 15: i=15 is row 15
                    ' column 1, i=17 is row 2 column 2.
                    For i As Integer = 1 To Cnt
                        If i > intNum Then
                            Start = i Mod intNum
                            Col = i \ intNum + 1
                            If i Mod intNum = 0 Then
                                Start = intNum
                                Col = Col - 1
                            End If
                        Else
                            Start = i
                            Col = 1
                        End If
                        If Cnt = 1 Then
                            y = 0
                            x = 0
                        Else
                            ' Here y holds the horizontal offset and x the vertical one. Each
                            ' column steps 305 pixels (width plus border) and each row steps 40
                            ' pixels (height plus margin), from a centring offset.
                            y = (GaugeForm.ClientSize.Width - FormWidth) / 2 + (cWidth + cGaugeBorderLine) * (Col - 1)
                            x = (GaugeForm.ClientSize.Height - GaugeNum) / 2 + (cHeight + GaugeMargineH) * (Start - 1)
                        End If
                        ' Every box shares the name "Gauge" so Controls.Find returns them all.
                        ' TabIndex i-1 is the only link back to entry i.
                        Gauges(i) = New PictureBox With {
                        .Name = "Gauge",
                        .Width = cWidth,
                        .Height = cHeight,
                        .Visible = False,
                        .TabIndex = i - 1,
                        .Left = y, .Top = x,
                        .BorderStyle = BorderStyle.FixedSingle,
                        .BackColor = Color.White}
                        Gauges(i).Visible = False
                        GaugeForm.Controls.Add(Gauges(i))
                        Gauges(i).Visible = False
                        Gauges(i).BringToFront()
                    Next

                    GaugeForm.Visible = True
                    If Cnt = 1 Then
                        Point = New Drawing.Point With {.X = cWidth, .Y = cHeight}
                        GaugeForm.Size = New Size(Point)
                    Else
                        Point = New Drawing.Point With {.X = FormWidth + 10, .Y = GaugeNum + 10}
                        GaugeForm.Size = New Size(Point)
                    End If
                    GaugeForm.ResumeLayout(True)
                    ' The boxes become visible only after layout resumes and the form has been
                    ' resized. Names are copied into the shared NameList at the same indexes.
                    For j As Integer = 1 To Cnt
                        Gauges(j).Visible = True
                        NameList(j) = txt(j)
                    Next


                End If
            End If

        End Sub

        ''' <summary>
        ''' Repaints every "Gauge" box on GaugeForm. Box k reads HaderStr(k) as its percent and
        ''' BarStr(k) as its label, where k is the box's TabIndex plus 1. Both arrays must reach the
        ''' highest such k.
        ''' </summary>
        Friend Shared Sub GaugePicttureBoxRefrash(ByVal HaderStr() As Integer, ByVal BarStr() As String)
            ' These statics persist across calls and are shared by all boxes. They hold the last
            ' label and percent drawn, so they reflect whichever box was painted last.
            Static BarStrOld As String
            Static DotOld As Integer
            Static iBox As Integer = 1
            Dim per As Integer
            Dim Width As Single
            Dim Height As Single
            Dim Left As Single
            Dim Tops As Single

            Dim ctl() As Control   '見つかったControlを返す配列
            Dim Gauges() As PictureBox
            Dim B As PictureBox

            Dim b_ReDraw As Boolean
            Dim Pt1 As Drawing.Point
            Dim Pt2 As Drawing.Point
            Dim Box As String

            If GaugeForm Is Nothing Then Exit Sub
            ctl = GaugeForm.Controls.Find("Gauge", False)

            If ctl.Length <> 0 Then
                Dim MaxIndex As Integer

                MaxIndex = ctl.Length
                ReDim Gauges(MaxIndex)

                GaugeForm.SuspendLayout()

                'ゲージ枠内に現在のパーセントを表示する
                For j As Integer = 1 To MaxIndex
                    B = ctl(j - 1)
                    ' Find returns controls in collection order, so the position in the data comes
                    ' from TabIndex, not from j.
                    iBox = B.TabIndex + 1
                    Gauges(iBox) = New PictureBox
                    Gauges(iBox) = B
                    Dim G As Graphics = GaugeShowRef(Gauges(iBox))
                    Dim Fonts As Font = New Font(cGaugeFont, cGaugeFontSize, FontStyle.Regular)
                    Dim strDot As StringFormat = Drawing.StringFormat.GenericDefault

                    ' A label different from the last drawn one clears the memory. This forces the
                    ' box to repaint below.
                    If BarStrOld <> BarStr(iBox) Then
                        BarStrOld = ""
                        DotOld = -1
                    End If
                    ' The percent is clamped to 0..MaxPercent for the text. A value of 0 also
                    ' clears DotOld when a higher value was drawn before, so a restart from zero
                    ' is repainted.
                    Select Case HaderStr(iBox)
                        Case 0
                            per = 0
                            If HaderStr(iBox) < DotOld Then
                                DotOld = -1
                            End If
                        Case Is < 0
                            per = 0
                        Case Is > MaxPercent
                            per = MaxPercent
                        Case Else
                            per = HaderStr(iBox)
                    End Select

                    Box = BarStr(iBox)
                    If Box = "" Then
                        Box = LTrim(Str(per)) & "%"
                    End If
                    ' Repaints when the label changed, when the percent rose above the last drawn
                    ' value, or when the caller's label is empty. Label "A" at 50 then "A" at 30
                    ' is skipped; "A" at 0 afterwards resets DotOld to -1 and repaints.
                    If BarStrOld <> Box Or per > DotOld Then
                        b_ReDraw = True
                    ElseIf BarStr(iBox) = "" Then
                        b_ReDraw = True
                    Else
                        b_ReDraw = False
                    End If

                    If b_ReDraw Then
                        Dim brushBar As Brush = New SolidBrush(Color.DeepSkyBlue)
                        Dim brushText As Brush = New SolidBrush(Color.DarkOliveGreen)
                        Dim brushBack As Brush = New SolidBrush(Color.White)
                        Dim ColorBox As Color = Color.White
                        Dim colorBoxS As Color = Color.Yellow

                        ' Measures the text with a 1000-pixel wrap limit, then centres it in the
                        ' box using the measured width and height.
                        Dim strSize As SizeF = G.MeasureString(Box, Fonts, 1000, strDot)
                        Width = strSize.Width
                        Height = strSize.Height
                        Left = (Gauges(iBox).Width - Width) / 2
                        Tops = (Gauges(iBox).Height - Height) / 2

                        Pt1.X = 0
                        Pt2.X = Gauges(iBox).ClientSize.Width
                        Pt1.Y = 0
                        Pt2.Y = Gauges(iBox).ClientSize.Height
                        G.FillRectangle(brushBack, Pt1.X, Pt1.Y, Pt2.X - Pt1.X, Pt2.Y - Pt1.Y)
                        ' The label is drawn on the cleared background first, so it shows even at
                        ' 0%.
                        G.DrawString(Box, Fonts, brushText, Left, Tops)

                        If per <> 0 Then
                            Pt1.X = 0
                            ' The bar width is a share of the client width. For example, 45 on a
                            ' 298-pixel client area gives 134 pixels.
                            Pt2.X = Gauges(iBox).ClientSize.Width * HaderStr(iBox) / 100
                            Pt1.Y = 0
                            Pt2.Y = Gauges(iBox).ClientSize.Height
                            G.FillRectangle(brushBar, Pt1.X, Pt1.Y, Pt2.X, Pt2.Y)
                            ' The text is drawn a second time so it stays on top of the bar that
                            ' just covered it.
                            G.DrawString(Box, Fonts, brushText, Left, Tops)
                        End If

                        brushBack.Dispose()
                        brushBar.Dispose()
                        brushText.Dispose()
                        BarStrOld = Box
                        DotOld = per
                    End If

                    G.Dispose()
                    Fonts.Dispose()
                    strDot.Dispose()
                    ' The drawing went into the box's Image bitmap, not onto the screen. Update
                    ' and Refresh make the new bitmap visible straight away.
                    Gauges(iBox).Update()
                    Gauges(iBox).Refresh()
                Next
                GaugeForm.Update()
                GaugeForm.Refresh()
                GaugeForm.ResumeLayout()
            End If
        End Sub


        ''' <summary>
        ''' Prepares the single-box gauge used by GaugePercent. It stores the stage names from
        ''' txt(1..UBound), sets every stage value to 0, sizes and centres the form, and creates the
        ''' box once per form.
        ''' </summary>
        Public Shared Sub GaugeShow(ByVal txt() As String, Optional ByVal OwnerForm As Form = Nothing)
            Const GaugeWidth = 300
            Const GaugeHeigth = 38


            Dim Usize As Integer = 0
            Dim msgWidth As Integer = GaugeWidth
            Dim msgHeigth As Integer = GaugeHeigth
            Dim blnMultiMsg As Boolean = False

            ' When txt has only index 0, the routine returns without touching the form or the
            ' lists. More than one name switches on the dot row drawn by GaugePercent.
            Usize = UBound(txt)
            If Usize = 0 Then Exit Sub
            If Usize > 1 Then blnMultiMsg = True
            ReDim NameList(Usize)
            ReDim ValueList(Usize)

            Dim TxtLength As Integer
            For i As Integer = 1 To Usize
                NameList(i) = txt(i)
                ValueList(i) = 0
            Next
            ' This is the width needed for one 6-pixel dot per stage plus 2-pixel gaps. For 37
            ' names it is 298, so 300 is kept; 38 names need 306, and the form widens to that.
            TxtLength = cGaugeDotSize * Usize + cGaugeMargin * (Usize + 1)

            If GaugeWidth < TxtLength Then
                msgWidth = TxtLength
            End If
            ' The extra 10 pixels of height leave room for the dot row under the text.
            If blnMultiMsg Then
                msgHeigth = msgHeigth + 10
            End If

            'ゲージウィンドウの作成
            If GaugeForm Is Nothing Then

                ' An existing form is reused, together with its box. Only a form cleared by
                ' GaugeClose leads to a new one here.
                GaugeForm = New Form
            End If
            GaugeForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            GaugeForm.Margin = New System.Windows.Forms.Padding(0)
            GaugeForm.Padding = New System.Windows.Forms.Padding(0)
            GaugeForm.Visible = False

            GaugeForm.Size = New Size(New Point With {.X = msgWidth, .Y = msgHeigth})
            GaugeForm.StartPosition = FormStartPosition.Manual
            GaugeForm.ShowInTaskbar = False

            ' Centring works as in GaugeShow_old. Placing on the primary screen ignores which
            ' monitor the owner is on when there is no owner.
            If OwnerForm Is Nothing Then
                GaugeForm.Left = (Screen.PrimaryScreen.Bounds.Width - msgWidth) / 2
                GaugeForm.Top = (Screen.PrimaryScreen.Bounds.Height - msgHeigth) / 2
            Else
                GaugeForm.Left = OwnerForm.Left + (OwnerForm.Width - msgWidth) / 2
                GaugeForm.Top = OwnerForm.Top + (OwnerForm.Height - msgHeigth) / 2
            End If

            GaugeForm.SuspendLayout()
            If GaugeForm.Controls.Find("Gauge", False).Length = 0 Then
                ' Dock Fill makes the box follow the form's size. The bitmap made later by
                ' GaugeShowRef keeps the size it had when first created.
                Gauge = New PictureBox With {
                    .Name = "Gauge",
                    .Width = msgWidth,
                    .Height = msgHeigth,
                    .Visible = True,
                    .TabIndex = 0,
                    .Left = 0,
                    .Top = 0,
                    .Dock = DockStyle.Fill,
                    .BorderStyle = BorderStyle.Fixed3D,
                    .BackColor = Color.White}
                GaugeForm.Controls.Add(Gauge)
                Gauge.BringToFront()
            End If
            Gauge.Visible = True
            GaugeForm.Visible = True

            GaugeForm.Size = New Size(New Point With {.X = msgWidth, .Y = msgHeigth})
            GaugeForm.ResumeLayout(True)
        End Sub

        ''' <summary>
        ''' Draws one bar for the stage whose name equals txt, records its percent in ValueList, and
        ''' marks each stage with a dot when there is more than one. An empty txt shows the percent
        ''' as text.
        ''' </summary>
        Public Shared Sub GaugePercent(ByVal Per As Integer, ByVal txt As String)
            ' Like the statics in GaugePicttureBoxRefrash, these remember the last text and
            ' percent drawn, so that identical calls skip repainting.
            Static GaugeTxt As String
            Static GaugeValue As Integer
            Static iBox As Integer = 1
            Dim per2 As Integer

            Dim Pt1 As Drawing.Point
            Dim Pt2 As Drawing.Point


            If GaugeForm Is Nothing Then Exit Sub
            If GaugeForm.Controls.Find("Gauge", False).Length = 0 Then Exit Sub

            Dim MaxIndex As Integer
            MaxIndex = UBound(NameList)
            Dim Index As Integer = 0
            Dim blnMultiMsg As Boolean = False

            ' Every name equal to txt gets the new percent. Index keeps the last match, or 0 when
            ' nothing matched, in which case no dot is marked as current.
            For i As Integer = 1 To MaxIndex
                If NameList(i) = txt Then
                    ValueList(i) = Per
                    Index = i
                End If
            Next
            If MaxIndex > 1 Then blnMultiMsg = True

            If GaugeTxt <> txt Then
                GaugeTxt = ""
                GaugeValue = -1
            End If
            ' The clamped value goes into per2. For 0, per2 keeps its initial 0; a reset to 0
            ' after a higher value clears GaugeValue so the drop is redrawn.
            Select Case Per
                Case 0
                    If Per < GaugeValue Then
                        GaugeValue = -1
                    End If
                Case Is < 0
                    per2 = 0
                Case Is > MaxPercent
                    per2 = MaxPercent
                Case Else
                    per2 = Per
            End Select

            Dim Value As String
            Value = txt
            ' The label is the caller's text or, when that is empty, the clamped percent, for
            ' example "45%".
            If Value = "" Then
                Value = LTrim(Str(per2)) & "%"
            End If
            Dim blnredraw As Boolean
            ' Unlike the older routine, any change of percent, up or down, causes a repaint.
            ' Repeated identical calls with non-empty text draw nothing.
            If (GaugeTxt <> Value Or per2 <> GaugeValue) Then
                blnredraw = True
            ElseIf txt = "" Then
                blnredraw = True
            Else
                blnredraw = False
            End If
            If blnredraw Then
                GaugeForm.SuspendLayout()
                ' The box is fetched again from the form rather than trusting the shared field.
                ' This keeps it correct after the form was replaced.
                Gauge = GaugeForm.Controls.Find("Gauge", False)(0)
                Dim G As Graphics
                G = GaugeShowRef(Gauge)
                Dim Fonts As Font
                Fonts = New Font(cGaugeFont, cGaugeFontSize, FontStyle.Regular)
                Dim strDot As StringFormat
                strDot = Drawing.StringFormat.GenericDefault

                Dim brushBar As Brush = New SolidBrush(Color.DeepSkyBlue)
                Dim Brushfill As Brush = New SolidBrush(Color.DarkOliveGreen)
                Dim brushBackGroudColor As Brush = New SolidBrush(Color.White)
                Dim ColorBox As Color = Color.White
                Dim colorBoxS As Color = Color.Yellow

                Dim strSize As SizeF
                Dim StrLeft As Single
                Dim strTop As Single
                Dim Width As Single
                Dim Height As Single
                strSize = G.MeasureString(Value, Fonts, 1000, strDot)
                Width = strSize.Width
                Height = strSize.Height

                StrLeft = (Gauge.Width - Width) / 2
                strTop = (Gauge.Height - Height) / 2
                If blnMultiMsg Then '下部に余白を調整
                    strTop = strTop - 4
                End If
                Pt1.X = 0
                Pt2.X = Gauge.ClientSize.Width
                Pt1.Y = 0
                Pt2.Y = Gauge.ClientSize.Height
                G.FillRectangle(brushBackGroudColor, Pt1.X, Pt1.Y, Pt2.X - Pt1.X, Pt2.Y - Pt1.Y)
                G.DrawString(Value, Fonts, Brushfill, StrLeft, strTop)


                If per2 <> 0 Then
                    Pt1.X = 0
                    ' The bar uses Per as passed by the caller, scaled to the client width. For
                    ' example, 50 on a 296-pixel client area fills 148 pixels.
                    Pt2.X = Gauge.ClientSize.Width * Per / 100
                    Pt1.Y = 0
                    Pt2.Y = Gauge.ClientSize.Height
                    G.FillRectangle(brushBar, Pt1.X, Pt1.Y, Pt2.X, Pt2.Y)
                    G.DrawString(Value, Fonts, Brushfill, StrLeft, strTop)
                End If
                ' One 6-pixel circle is drawn per stage along the bottom-right corner. A stage at
                ' exactly 100 is filled dark, the current stage is filled green, and the others
                ' are outlines.
                If blnMultiMsg Then
                    Dim DotPen As Pen = New Pen(Brushfill)
                    Dim brushCurrent As Brush = New SolidBrush(Color.LawnGreen)

                    Dim DotSize As Single = cGaugeDotSize
                    ' The first dot starts 8 pixels per stage in from the right edge and steps 8.
                    ' With 3 stages on width W, the dots start at W-24, W-16 and W-8, 8 pixels
                    ' above the bottom.
                    Width = Gauge.ClientSize.Width - 8 * MaxIndex
                    Height = Gauge.ClientSize.Height - 8

                    For i As Integer = 1 To MaxIndex

                        If ValueList(i) = 100 Then
                            G.FillEllipse(Brushfill, Width, Height, DotSize, DotSize)
                        ElseIf i = Index Then
                            G.FillEllipse(brushCurrent, Width, Height, DotSize, DotSize)
                        End If

                        G.DrawEllipse(DotPen, Width, Height, DotSize, DotSize)
                        Width = Width + 8
                    Next
                    DotPen.Dispose()
                    brushCurrent.Dispose()
                End If

                brushBackGroudColor.Dispose()
                brushBar.Dispose()
                Brushfill.Dispose()
                GaugeTxt = Value
                GaugeValue = per2
                G.Dispose()
                Fonts.Dispose()
                strDot.Dispose()
                ' Exceptions from the repaint calls are caught and discarded, so they never reach
                ' the caller.
                Try
                    Gauge.Update()
                    Gauge.Refresh()
                    GaugeForm.Update()
                    GaugeForm.Refresh()

                Catch ex As Exception

                End Try

                GaugeForm.ResumeLayout()
            End If
        End Sub


        ''' <summary>
        ''' Creates the box's bitmap the first time it is needed, sized to the client area, and
        ''' returns a Graphics that draws into it. Each caller disposes that Graphics after drawing.
        ''' </summary>
        Friend Shared Function GaugeShowRef(ByVal gauges As PictureBox) As Graphics


            If gauges.Image Is Nothing Then
                gauges.Image = New Bitmap(gauges.ClientRectangle.Width, gauges.ClientRectangle.Height)
            End If
            ' Because the drawing goes into Image, the PictureBox repaints it by itself. The
            ' progress picture therefore survives being covered and uncovered.
            Return Graphics.FromImage(gauges.Image)

        End Function

        ''' <summary>
        ''' Closes and disposes the form, then forgets it, so the next GaugeShow builds a fresh form
        ''' and box. Calling it when no gauge is open is allowed.
        ''' </summary>
        Public Shared Sub GaugeClose()
            If GaugeForm IsNot Nothing Then
                GaugeForm.Close()
                GaugeForm.Dispose()
            End If
            GaugeForm = Nothing
        End Sub

    End Class

    ''' <summary>
    ''' Feature switches read by other code. All of them return True, except the last three, which
    ''' follow SoftwareCenterFlag and so read the registry on each access.
    ''' </summary>
    Public Class DevelopmentFlag

#Region "開発中機能"
        Public Shared ReadOnly Property JikuAddXY As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property JobDataDiffUpdate As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property WallSideOutIn As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property GirderBeamSideLeftRight As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property SlabCantiBaseTipEdgeNo As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property ColGirJointSTA As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property ShowEditDialogFlag As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property KozoListDrawing2 As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property CCC2PPP_Flag As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property CJJPlanFlag As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property GJJPlanFlag As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property AiStructureImportFlag As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property DiaphragmFlag As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property TblKozaiFlag As Boolean
            Get
                Return True
            End Get
        End Property
        Public Shared ReadOnly Property VOIDstaFlag As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property DrawKuiListFlag As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property HariDanmenListSlabKaburiFlag As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property ArrangeSearchGUID As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property FuseJikuDrawing As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property FuseJikuSekozuDrawing As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property FuseJikuPrint As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property ListDrawControlPictBox As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property ArrangeFrameCopyZ As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property SakuzuTableManager As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property StaChangePolyCalc1 As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property DrawLayerFuseJikuList As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property CantiSlabHaunchTaper As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property ArrangeKabegumi As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property Dxf2DwgConvert As Boolean
            Get
                Return True
            End Get
        End Property
        Public Shared ReadOnly Property DrawingLayout As Boolean
            Get
                Return True
            End Get
        End Property
        Public Shared ReadOnly Property SSSSTAaddDeck As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property AiStructureExportFlag As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property BeamBraceKozaiTypeAdded As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property ToriJikuHidden As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property DrawingLayoutFuseJiku As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Depends on the registry value behind SoftwareCenterFlag. An unconvertible stored value
        ''' makes this property throw rather than return False.
        ''' </summary>
        Public Shared ReadOnly Property BeamConSpecSTA As Boolean
            Get
                Return SoftwareCenterFlag
            End Get
        End Property

        Public Shared ReadOnly Property SecondaryMemberCalculationFlag As Boolean
            Get
                Return SoftwareCenterFlag
            End Get
        End Property

        Public Shared ReadOnly Property FFFstaSS7typeAdded As Boolean
            Get
                Return SoftwareCenterFlag
            End Get
        End Property

#End Region ' 開発中機能

    End Class
End Class
End Namespace
