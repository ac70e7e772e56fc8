''' <summary>
''' The fixed names and values that MainWindow uses.
''' </summary>
Public Module SnapshotConstants
    ' Paths. The folder names end in a backslash, since they are joined with &.
    Public Const DEFALUT_WORKINGPATH As String = "C:\test\SnapShotGDL\"
    Public Const DEFALUT_GDLNAME As String = "GDL\"
    Public Const DEFALUT_ENCRYPTINPUTNAME As String = "EncryptInput\"
    Public Const DEFALUT_ENCRYPTOUTPUTNAME As String = "EncryptOutput\"
    Public Const DEFALUT_DECRYPTOUTPUTNAME As String = "decryptFiles\"
    Public Const DEFALUT_TEMP As String = "Temp\"
    Public Const DEFALUT_DICPATH As String = "\"
    ' Path.GetDirectoryName leaves "file:\" of a file:/// CodeBase before the drive letter.
    Public Const CODEBASE_PREFIX As String = "file:\"
    Public Const SIXAFILE As String = "Snapshot.sixa"
    Public Const DEFALUT_PRIVATEKEY As String = "Snapshot.key"
    Public Const ALLDLL As String = ".dll"

    ' Command line: -path:<folder> -result:<type> -interval:<milliseconds>.
    Public Const COMMANDPATH As String = "-path:"
    Public Const COMMANDRESULT As String = "-result:"
    Public Const COMMANDINTERVAL As String = "-interval:"
    Public Const PATHINDEX As Integer = 1
    Public Const RESULTINDEX As Integer = 1
    Public Const INTERVALINDEX As Integer = 1
    Public Const WORKINGPATH As String = "WorkingPath"
    Public Const RESULTTYPE As String = "ResultType"
    Public Const TIMERINTERVAL As String = "TimerInterval"
    Public Const ENCRYPTION As String = "encryption"
    Public Const DEFALUT_RESULTTYPE As String = "manual"
    Public Const DEFALUT_TIMERINTERVAL As Integer = 2000
    Public Const MIN_TIMERINTERVAL As Integer = 500
    Public Const MAX_TIMERINTERVAL As Integer = 20000

    ' Activation: every adapter address is tried, each followed by the fixed part of the key.
    Public Const ENCRYPTION_NUM As Integer = 0
    Public Const DEFALUT_EMPTY2 As Integer = 1
    Public Const AES_PASSWORD As String = "SnapshotGDL"
    ' Section markers of the activation text, and the category flags other than 1, 2 and 3.
    Public Const SYSTEM_Name As String = "[System]"
    Public Const TITLE As String = "[Title]"
    Public Const TITLE2 As String = "[Subtitle]"
    Public Const DRIVE As String = "[Drive]"
    Public Const SYSTEM_BLANK As String = "[Blank]"
    Public Const CHI_BASE As String = "4"
    Public Const Lang_Chi As String = "5"
    Public Const Lang_German As String = "6"

    ' Assembly lookup: the simple name of "Name, Version=...", and where the host keeps its own.
    Public Const FIRSTSPLIT As Char = ","c
    Public Const FIRSTINDEX As Integer = 0
    Public Const ABB800xA As String = "ABB800xA"
    Public Const INSTALLDIR As String = "AFW_INSTALLDIR"
    Public Const CURRENTPATH As String = "\bin"
    Public Const BINFOLDER As String = "\bin"
    Public Const DRIVERSFOLDER As String = "\drivers"
End Module
