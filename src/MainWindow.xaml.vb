' Walks the aspects of selected aspect categories in the connected control system one at a time on
' a timer, and hands each object and aspect to a SnapshotWindow that exports its graphic. The work
' is unlocked by activation text decrypted from a file. The constructor reads command-line
' settings and prepares working folders. It then tries network adapter addresses as part of an AES
' key until one decrypts the activation file, and parses the text into the category table and four
' labels. StartGdl counts the aspects in each category, and ActiveGdl toggles running and, once
' only, archives earlier files. StartChecking re-arms a DispatcherTimer on every tick and advances
' one aspect only when the snapshot window reports isDone.
Imports System.Windows
Imports Afw.Interop.ABBObjectAutomationInterfaces
Imports ABB.xA.ProcessGraphics.GDLSupport
Imports ABB.xA.ProcessGraphics.Adapter
Imports ABB.xA.ProcessGraphics.SystemAccess
Imports System.Windows.Threading
Imports System.IO
Imports ABB.xA.Core
Imports ABB.xA.Core.AspectObjects

''' <summary>
''' Its fields carry state across timer ticks: mCkeckedAspectCategoryName, mABBAspects and
''' mAspectTotal describe the category being walked, and an empty name means no category is chosen
''' or none is left.
''' </summary>
Public Class MainWindow
    Inherits Window
    Private mABBSystem As ABBSystem
    Private mABBSystems As ABBSystems
    Private mABBObject As ABBObject
    Private mABBAspect As ABBAspect
    Private mABBAspects As ABBAspects
    ''' <summary>
    ''' Key is the trimmed name cut from an activation line, and value is that line's last
    ''' character. Values "1" and "2" make the aspect list include inherited aspects, and the value
    ''' is also passed to GetGraphic.
    ''' </summary>
    Private mDicAspectCategory As New Dictionary(Of String, String)
    ''' <summary>
    ''' Holds the index of the last aspect handed out in each category. It is -1 before the first
    ''' aspect, and 500 or 50 once the category is finished. Only categories with at least one
    ''' aspect get an entry.
    ''' </summary>
    Private mDicAspectCount As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Reset to the aspect count of the current category by GetAspectCount.
    ''' </summary>
    Private mAspectTotal As Integer = 600
    Private mCkeckedAspectCategoryName As String
    Private mTimer As DispatcherTimer
    ''' <summary>
    ''' Toggled by ActiveGdl; StartChecking advances only while this is true.
    ''' </summary>
    Private bRunning As Boolean
    Private mSnapshotWindow As SnapshotWindow
    Private mObjectManager As IDisposableObjectManager
    Private mDicProperty As New Dictionary(Of String, String)
    ''' <summary>
    ''' Buffer of letters and digits typed while the hidden buttons are not visible, matched against
    ''' mUnlockSequence.
    ''' </summary>
    Private mPressedKeys As String = ""
    Private mInputPath As String
    Private mOutputPath As String
    Private mGDLPath As String
    Private mDecryptOut As String
    Private mWorkingPath As String
    Private mResultType As String
    Private mPrivateKeyPath As String = DEFALUT_PRIVATEKEY
    Private mUnlockSequence As String = "<UNLOCK_KEY_SEQUENCE>"
    Private mAesPassword As String = AES_PASSWORD
    Private mSixaFile As String = SIXAFILE
    ''' <summary>
    ''' Folder of the executing assembly, with CODEBASE_PREFIX stripped from the CodeBase URI so it
    ''' can be joined with file names.
    ''' </summary>
    Private mExePath As String = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).Replace(CODEBASE_PREFIX, "")
    Private mTimerInterval As Integer

    Public Sub New()
        Dim bActivated As Boolean = False
        ' Registered before any system object is created, so that dependent assemblies not beside
        ' the executable can be located by AssemblyResolve.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf AssemblyResolve
        Dim iI As Integer
        Try
            ' If no default system can be reached, the window closes at once and nothing below
            ' runs.
            mABBSystems = New ABBSystems()
            mABBSystem = mABBSystems.DefaultSystem
        Catch ex As Exception
            MessageBox.Show("No Connection.")
            Me.Close()
            Return
        End Try

        ' Each setting given on the command line overrides its default, and each missing key falls
        ' back to the DEFALUT_ value.
        mDicProperty = getProperty()
        If Not mDicProperty.TryGetValue(WORKINGPATH, mWorkingPath) Then
            mWorkingPath = DEFALUT_WORKINGPATH
        End If
        If Not mDicProperty.TryGetValue(RESULTTYPE, mResultType) Then
            mResultType = DEFALUT_RESULTTYPE
        End If
        If Not mDicProperty.TryGetValue(TIMERINTERVAL, mTimerInterval) Then
            mTimerInterval = DEFALUT_TIMERINTERVAL
        End If
        ' Keep the interval within MIN_TIMERINTERVAL..MAX_TIMERINTERVAL whatever the command line
        ' gave.
        If mTimerInterval < MIN_TIMERINTERVAL Then
            mTimerInterval = MIN_TIMERINTERVAL
        End If
        If mTimerInterval > MAX_TIMERINTERVAL Then
            mTimerInterval = MAX_TIMERINTERVAL
        End If
        ' Every folder path below is built by plain string concatenation onto mWorkingPath.
        If Not Directory.Exists(mWorkingPath) Then
            MessageBox.Show("Please check the keyword " & mWorkingPath & "in properties file.")
            Me.Close()
            Return
        End If

        mGDLPath = mWorkingPath & DEFALUT_GDLNAME
        mInputPath = mWorkingPath & DEFALUT_ENCRYPTINPUTNAME
        mOutputPath = mWorkingPath & DEFALUT_ENCRYPTOUTPUTNAME
        mDecryptOut = mWorkingPath & DEFALUT_DECRYPTOUTPUTNAME
        InitializeComponent()
        LblMac.Content = ""
        mObjectManager = ObjectManagerFactory.CreateObjectManager(System800xA.GetCurrent())
        Dim sCheckHex As String = ""

        ' Folder creation, reading the activation file and decryption share one Try, so an IO
        ' failure shows its message and leaves the window unactivated.
        Try
            If Not Directory.Exists(mInputPath) Then
                Directory.CreateDirectory(mInputPath)
            End If
            If Not Directory.Exists(mOutputPath) Then
                Directory.CreateDirectory(mOutputPath)
            End If
            If Not Directory.Exists(mGDLPath) Then
                Directory.CreateDirectory(mGDLPath)
            End If

            If Not Directory.Exists(mInputPath & DEFALUT_TEMP) Then
                Directory.CreateDirectory(mInputPath & DEFALUT_TEMP)
            End If
            If Not Directory.Exists(mOutputPath & DEFALUT_TEMP) Then
                Directory.CreateDirectory(mOutputPath & DEFALUT_TEMP)
            End If

            Dim Mac As ArrayList = getMacAddress()
            iI = ENCRYPTION_NUM
            ' The copy in the GDL folder is preferred over the one beside the executable; if
            ' neither exists, sCheckHex stays empty.
            If File.Exists(mGDLPath & mSixaFile) Then
                sCheckHex = File.ReadAllText(mGDLPath & mSixaFile)
            Else
                If File.Exists(mExePath & DEFALUT_DICPATH & mSixaFile) Then
                    sCheckHex = File.ReadAllText(mExePath & DEFALUT_DICPATH & mSixaFile)
                End If
            End If
            ' Tries the adapter addresses from index ENCRYPTION_NUM, stepping by DEFALUT_EMPTY2,
            ' and stops at the first non-empty decryption. A wrong key raises
            ' CryptographicException, which is swallowed so the next address is tried. For
            ' example, if the first address tried throws and the second yields text, the loop ends
            ' after two passes with bActivated True.
            While (iI < Mac.Count And bActivated = False)

                Dim AesCencrypt As New AesSimpleTools(Mac(iI) & mAesPassword)
                Try
                    LblMac.Content = AesCencrypt.DecryptString(sCheckHex)
                    If LblMac.Content <> "" Then
                        bActivated = True
                    End If
                Catch ex As Security.Cryptography.CryptographicException
                End Try
                AesCencrypt = Nothing
                iI = iI + DEFALUT_EMPTY2
            End While

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try
        ' The Start button is enabled only when some activation text was decrypted.
        If LblMac.Content = "" Then
            LblMac.Content = "Without Activation." & System.Environment.NewLine & "Snapshot GDL will NOT be exported."
        Else
            BtnStart.IsEnabled = True
        End If
        Dim sActivationText As String = LblMac.Content.ToString()
        ' Assigning NewLine to a Char keeps only its first character. On Windows each line after
        ' the first therefore keeps a leading line feed: Trim removes it for the tests, and
        ' Substring(1, 8) steps over it when the key is cut.
        Dim NewLineStr() As Char = New Char(0) {}
        NewLineStr(0) = System.Environment.NewLine
        Dim strs() As String = sActivationText.Split(NewLineStr)
        Dim sSection As String = ""
        mDicAspectCategory.Clear()
        ' A small section state machine runs over the lines: a SYSTEM_Name line opens the category
        ' section, TITLE or TITLE2 closes it, and DRIVE opens the label section.
        For Each str As String In strs
            If str.Trim().StartsWith(SYSTEM_Name) Then
                sSection = SYSTEM_Name
            End If
            If (str.Trim().StartsWith(TITLE) Or (str.Trim().StartsWith(TITLE2))) Then
                sSection = ""
            End If
            If str.Trim().StartsWith(DRIVE) Then
                sSection = DRIVE
            End If
            If (sSection = SYSTEM_Name) Then
                ' Only lines ending in 1, 2 or 3, or in one of the named markers, become
                ' categories. The stored value is the last character of the line.
                If (str.Trim().EndsWith("1") Or str.Trim().EndsWith(CHI_BASE) Or str.Trim().EndsWith("2") Or str.Trim().EndsWith(Lang_Chi) Or str.Trim().EndsWith("3") Or str.Trim().EndsWith(Lang_German)) Then

                    ' For a line whose trimmed text starts with "SW", the key is cut from index 1
                    ' of the trimmed text, so it begins after the S.
                    If str.TrimStart().StartsWith("SW") Then
                        mDicAspectCategory.Add(str.TrimStart().Substring(1, 8).Trim(), str.Substring(str.Length - 1).Trim())
                    Else

                        mDicAspectCategory.Add(str.Substring(1, 8).Trim(), str.Substring(str.Length - 1).Trim())
                    End If

                End If
            End If
            If (sSection = DRIVE) Then

                ' A SYSTEM_BLANK line clears all four labels. Each other line fills the first
                ' empty label in the order Label2, Label1, Label3, Label6, and lines arriving
                ' after all four are full are ignored. For example, lines A, B, blank, C leave C
                ' in Label2.
                If (str.Trim().StartsWith(SYSTEM_BLANK)) Then

                    Me.Label2.Content = ""
                    Me.Label1.Content = ""
                    Me.Label3.Content = ""
                    Me.Label6.Content = ""

                ElseIf (Me.Label2.Content = "") Then
                    Me.Label2.Content = str.Trim()
                ElseIf (Me.Label1.Content = "") Then
                    Me.Label1.Content = str.Trim()

                ElseIf (Me.Label3.Content = "") Then
                    Me.Label3.Content = str.Trim()
                ElseIf (Me.Label6.Content = "") Then
                    Me.Label6.Content = str.Trim()
                End If


            End If
        Next
        ' Created once the loop above has filled Label6 from the activation text.
        mSnapshotWindow = New SnapshotWindow(mPrivateKeyPath, mInputPath, mOutputPath, mGDLPath, mTimerInterval, Label6.Content)
        ' Starts as done so that the first StartChecking call may hand out an aspect.
        mSnapshotWindow.isDone = True

        ' In ENCRYPTION result mode the run starts without a click. If the window is not
        ' activated, the app closes instead, because CloseApp closes in this mode whatever its
        ' argument.
        If (mResultType = ENCRYPTION) Then
            If BtnStart.IsEnabled Then
                Me.StartGdl()
                Me.ActiveGdl()
            Else

                Me.CloseApp(False)
            End If

        End If


        mSnapshotWindow.Activate()
        mSnapshotWindow.Show()
    End Sub

    ''' <summary>
    ''' Returns an ArrayList of the hex strings of every adapter's physical address, in enumeration
    ''' order, skipping adapters whose address string is empty.
    ''' </summary>
    Public Function getMacAddress()
        Dim sMacAddress As String = ""
        Dim nic As System.Net.NetworkInformation.NetworkInterface = Nothing
        Dim lAddress As New ArrayList
        For Each nic In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()

            sMacAddress = nic.GetPhysicalAddress().ToString()
            If sMacAddress <> "" Then
                lAddress.Add(sMacAddress)
            End If
        Next
        Return lAddress

    End Function


    ''' <summary>
    ''' Picks the first category in key order whose counter is below 6, loads its aspect list with
    ''' the inherited-aspects setting, and sets mAspectTotal to its count. Finished categories carry
    ''' 500 or 50, so they are passed over. If none qualifies, the name stays "" and the total stays
    ''' 60.
    ''' </summary>
    Private Sub GetAspectCount()
        mAspectTotal = 60
        mCkeckedAspectCategoryName = ""
        For Each Ename In mDicAspectCount.Keys
            If mDicAspectCount(Ename) < 6 Then
                mCkeckedAspectCategoryName = Ename
                mABBAspects = mABBSystem.AspectCategories(mCkeckedAspectCategoryName).Aspects
                If mDicAspectCategory(mCkeckedAspectCategoryName) = "1" Or mDicAspectCategory(mCkeckedAspectCategoryName) = "2" Then
                    mABBAspects.IncludeInheritedAspects(True)
                Else
                    mABBAspects.IncludeInheritedAspects(False)
                End If

                mAspectTotal = mABBAspects.Count
                Exit For
            End If
        Next

    End Sub
    Private bMeetPurchased As Boolean = False
    ''' <summary>
    ''' Runs once from ActiveGdl and then as the Tick handler. The previous timer is stopped and
    ''' dropped, so one timer is live at a time, and every call except the completion return ends by
    ''' arming a new one. While stopped or busy, a call only re-arms the timer.
    ''' </summary>
    Private Sub StartChecking()

        If mTimer IsNot Nothing Then
            mTimer.IsEnabled = False
            mTimer.Stop()

            mTimer = Nothing
        End If
        If mCkeckedAspectCategoryName = "" Then
            GetAspectCount()
        End If
        ' An aspect is handed out only when the previous snapshot has finished and the run is
        ' active.
        If mSnapshotWindow.isDone And bRunning Then
            mABBAspect = Nothing

            If mCkeckedAspectCategoryName <> "" Then
                ' A counter below total minus 1 means another aspect remains, so the counter is
                ' raised and that index is used. For example, with 4 aspects the counter goes -1,
                ' 0, 1, 2, 3; at 3 the test fails and the category is finished.
                If mDicAspectCount(mCkeckedAspectCategoryName) < (mAspectTotal - 1) Then
                    mDicAspectCount(mCkeckedAspectCategoryName) = mDicAspectCount(mCkeckedAspectCategoryName) + 1
                    mABBAspect = mABBAspects(mDicAspectCount(mCkeckedAspectCategoryName))
                    mABBObject = mABBAspect.[Object]

                    ' The label shows a 1-based position, so counter 0 displays [1/total].
                    lblFile.Content = mABBAspect.AspectCategory.Name & "]" & "[" & (mDicAspectCount(mCkeckedAspectCategoryName) + 1).ToString() & "/" & mAspectTotal & "][" & mABBObject.[Name] & "]" & mABBAspect.Name
                Else
                    ' Above 6, so GetAspectCount passes over the finished category.
                    mDicAspectCount(mCkeckedAspectCategoryName) = 500
                    ' The next category's counter was set to -1 by ActiveGdl, so the increment
                    ' below yields index 0.
                    GetAspectCount()
                    If mCkeckedAspectCategoryName <> "" Then
                        mDicAspectCount(mCkeckedAspectCategoryName) = mDicAspectCount(mCkeckedAspectCategoryName) + 1
                        mABBAspect = mABBAspects(mDicAspectCount(mCkeckedAspectCategoryName))
                        mABBObject = mABBAspect.[Object]

                        lblFile.Content = mABBAspect.AspectCategory.Name & "]" & "[" & (mDicAspectCount(mCkeckedAspectCategoryName) + 1).ToString() & "/" & mAspectTotal & "][" & mABBObject.[Name] & "]" & mABBAspect.Name
                    End If
                End If
            End If

            ' An empty name means no category is left, or none had aspects; the run is marked done
            ' and the window closes.
            If mCkeckedAspectCategoryName = "" Then
                lblFile.Content = "Snapshot completed"
                bMeetPurchased = True
                CloseApp(True)

                Return
            End If
            ' Blocks further advances until isDone is true again.
            mSnapshotWindow.isDone = False
            mSnapshotWindow.GetGraphic(mABBObject, mABBAspect, mObjectManager, mDicAspectCategory(mCkeckedAspectCategoryName))

        End If
        mTimer = New DispatcherTimer()
        AddHandler mTimer.Tick, AddressOf StartChecking
        mTimer.Interval = New TimeSpan(0, 0, 0, 0, DEFALUT_TIMERINTERVAL)
        mTimer.Start()

    End Sub
    ''' <summary>
    ''' A click recounts the categories (only before the first run) and toggles running.
    ''' </summary>
    Private Sub BtnStart_Click(sender As Object, e As RoutedEventArgs) Handles BtnStart.Click
        Me.StartGdl()
        Me.ActiveGdl()
    End Sub

    ''' <summary>
    ''' Runs only while bMeetPurchased is False. It rebuilds the counters and lists each category
    ''' name, padded to 20 characters, with its aspect count in LblMac. A category whose lookup
    ''' throws is skipped, and a category with no aspects gets no counter, so it is never walked.
    ''' </summary>
    Private Sub StartGdl()
        Dim oAspects As ABBAspects

        If (Not bMeetPurchased) Then
            LblMac.Content = ""
            mCkeckedAspectCategoryName = ""
            mDicAspectCount.Clear()

            For Each Ename In mDicAspectCategory.Keys
                Try
                    oAspects = mABBSystem.AspectCategories(Ename).Aspects
                    If mDicAspectCategory(Ename) = "1" Or mDicAspectCategory(Ename) = "2" Then
                        oAspects.IncludeInheritedAspects(True)
                    Else
                        oAspects.IncludeInheritedAspects(False)
                    End If
                    LblMac.Content = LblMac.Content & System.Environment.NewLine & mABBSystem.AspectCategories(Ename).[Name].PadRight(20) & "1(s)" & oAspects.Count.ToString()
                    If oAspects.Count > 0 Then
                        mDicAspectCount.Add(Ename, 0)

                    End If
                Catch skipEx As Exception

                End Try
            Next
        End If
    End Sub

    Private Sub ShowRunState()

        If (Not bRunning) Then
            BtnStart.Content = "Start"
            lblStop.Visibility = Visibility.Visible
            lblRunning.Visibility = Visibility.Hidden
        Else
            BtnStart.Content = "Stop"
            lblStop.Visibility = Visibility.Hidden
            lblRunning.Visibility = Visibility.Visible
        End If
    End Sub
    ''' <summary>
    ''' The first call sets bMeetPurchased, so StartGdl and the archiving below do not repeat. It
    ''' moves the current files of the input and output folders into their temp subfolders,
    ''' replacing older copies there, then sets every counter to -1.
    ''' </summary>
    Private Sub ActiveGdl()

        ' Each call flips the flag: stopped becomes running and running becomes stopped.
        bRunning = Not bRunning
        ShowRunState()

        If Not bMeetPurchased Then
            bMeetPurchased = True
            Dim filesDone() As String = Directory.GetFiles(mInputPath)
            For Each sFileDone In filesDone
                ' The temp path is formed by replacing mInputPath inside the full file name.
                Dim sDoneName As String = sFileDone.Replace(mInputPath, mInputPath & DEFALUT_TEMP)

                If File.Exists(sDoneName) Then

                    File.Delete(sDoneName)

                End If
                Try
                    File.Move(sFileDone, sDoneName)
                Catch exMove As Exception
                    MessageBox.Show(sFileDone & " is being used by another Process, Please close.")
                End Try


            Next
            Dim filesThisTime() As String = Directory.GetFiles(mOutputPath)
            For Each sFileNameBefore In filesThisTime
                Dim sFileAftter As String = sFileNameBefore.Replace(mOutputPath, mOutputPath & DEFALUT_TEMP)

                If File.Exists(sFileAftter) Then

                    File.Delete(sFileAftter)

                End If
                Try
                    File.Move(sFileNameBefore, sFileAftter)
                Catch exMove As Exception
                    MessageBox.Show(sFileNameBefore & " is being used by another Process, Please close.")
                End Try

            Next
            For Each skey In mDicAspectCategory.Keys
                ' -1, so the counter that StartChecking raises before use starts at index 0.
                If mDicAspectCount.ContainsKey(skey) Then
                    mDicAspectCount(skey) = -1
                End If
            Next


        End If
        ' When toggled to stopped, the existing timer chain keeps ticking but idles.
        If (bRunning) Then
            StartChecking()
        End If

    End Sub


    Private Sub BtnClose_Click(sender As Object, e As RoutedEventArgs) Handles BtnClose.Click
        Me.CloseApp(True)
    End Sub
    ''' <summary>
    ''' Closes the window in ENCRYPTION mode or when asked to; otherwise sets bRunning True and
    ''' refreshes the run-state labels.
    ''' </summary>
    Private Sub CloseApp(ByVal Closeit As Boolean)
        If (mResultType = ENCRYPTION Or Closeit) Then
            Me.Close()
            Me.Close()
        Else
            bRunning = True
            ShowRunState()
        End If

    End Sub


    ''' <summary>
    ''' Scans the command-line arguments for case-insensitive prefixes and takes each value from
    ''' PATHINDEX, RESULTINDEX or INTERVALINDEX characters past the first colon. The result and
    ''' interval values are lower-cased. Giving an option twice makes Add throw, because the key
    ''' already exists.
    ''' </summary>
    Private Function getProperty() As Dictionary(Of String, String)
        Dim DicResult As New Dictionary(Of String, String)
        Dim sValue = ""

        For Each a As String In System.Environment.GetCommandLineArgs()
            If (a.ToLower().StartsWith(COMMANDPATH)) Then
                sValue = a.Substring(a.IndexOf(":") + PATHINDEX)
                DicResult.Add(WORKINGPATH, sValue)
            End If
            If (a.ToLower().StartsWith(COMMANDRESULT)) Then
                sValue = a.Substring(a.IndexOf(":") + RESULTINDEX).ToLower()
                DicResult.Add(RESULTTYPE, sValue)
            End If
            If (a.ToLower().StartsWith(COMMANDINTERVAL)) Then
                sValue = a.Substring(a.IndexOf(":") + INTERVALINDEX).ToLower()
                DicResult.Add(TIMERINTERVAL, sValue)
            End If


        Next
        Return DicResult
    End Function

    ''' <summary>
    ''' Takes the simple name before FIRSTSPLIT and returns Nothing for names starting with
    ''' ABB800xA. Otherwise it probes the drivers folder, then the bin folder, under the INSTALLDIR
    ''' environment variable and loads the first DLL found. Any exception also yields Nothing.
    ''' </summary>
    Private Function AssemblyResolve(sender As Object, args As ResolveEventArgs) As System.Reflection.Assembly

        Try

            Dim assemblyName As String = args.Name.Split(FIRSTSPLIT)(FIRSTINDEX)
            If (assemblyName.StartsWith(ABB800xA)) Then
                Return Nothing
            End If
            ' Is this file present in the directory of this app .exe?
            Dim sBinPath As String = System.Environment.GetEnvironmentVariable(INSTALLDIR) & CURRENTPATH
            Dim sDriversPath As String = sBinPath.Replace(BINFOLDER, DRIVERSFOLDER)
            Dim listIncludePath = {sDriversPath, sBinPath}
            For Each sIncludePath As String In listIncludePath
                Dim sDllPath As String = sIncludePath & DEFALUT_DICPATH & assemblyName & ALLDLL

                If File.Exists(sDllPath) Then
                    Return System.Reflection.Assembly.LoadFrom(sDllPath)
                End If
            Next

        Catch ex As Exception

        End Try


        ' In all other cases, return a null
        Return Nothing
    End Function


    ''' <summary>
    ''' Top-row digits drop their leading "D" and keypad digits drop "NumPad", so D7 and NumPad7
    ''' both append "7". The two hidden buttons show while the buffer ends with mUnlockSequence and
    ''' hide on every other key.
    ''' </summary>
    Private Sub Window_KeyUp(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyUp

        ' A Visible button clears the buffer, and this key is not recorded.
        If (BtnHide.Visibility = Visibility.Visible) Then
            mPressedKeys = ""

        Else
            If e.Key >= Input.Key.A And e.Key <= Input.Key.Z Then
                mPressedKeys = mPressedKeys & e.Key.ToString()
            End If
            If e.Key >= Input.Key.D0 And e.Key <= Input.Key.D9 Then
                mPressedKeys = mPressedKeys & e.Key.ToString().Substring(1)
            End If
            If e.Key >= Input.Key.NumPad0 And e.Key <= Input.Key.NumPad9 Then
                mPressedKeys = mPressedKeys & e.Key.ToString().Substring(6)
            End If
            If mPressedKeys.EndsWith(mUnlockSequence) Then
                BtnHide.Visibility = Visibility.Visible
                BtnFileDecrypt.Visibility = Visibility.Visible
            Else
                BtnHide.Visibility = Visibility.Hidden
                BtnFileDecrypt.Visibility = Visibility.Hidden
            End If
        End If

    End Sub

    ''' <summary>
    ''' Hides both buttons and clears the buffer, so the sequence must be typed again.
    ''' </summary>
    Private Sub BtnHide_Click(sender As Object, e As RoutedEventArgs) Handles BtnHide.Click
        BtnHide.Visibility = Visibility.Hidden
        BtnFileDecrypt.Visibility = Visibility.Hidden
        mPressedKeys = ""
    End Sub

    ''' <summary>
    ''' Empties or creates the decrypt folder, then decrypts each file of the input folder with the
    ''' private key and writes the text under the same file name. A file that already exists there
    ''' is overwritten, not appended to.
    ''' </summary>
    Private Sub BtnFileDecrypt_Click(sender As Object, e As RoutedEventArgs) Handles BtnFileDecrypt.Click
        Me.Cursor = System.Windows.Input.Cursors.Wait
        Dim DecyptString As String

        If Directory.Exists(mDecryptOut) Then
            Dim filesDecrytOut() As String = Directory.GetFiles(mDecryptOut)
            For Each decryptoutFile As String In filesDecrytOut
                File.Delete(decryptoutFile)
            Next
        Else
            Directory.CreateDirectory(mDecryptOut)
        End If

        Dim files() As String = Directory.GetFiles(mInputPath)
        For Each sEncryptedFile As String In files
            DecyptString = mSnapshotWindow.Decrypt(sEncryptedFile, mPrivateKeyPath)
            Dim oWriter As New StreamWriter(mDecryptOut & sEncryptedFile.Substring(mInputPath.Length), False)
            oWriter.WriteLine(DecyptString)
            oWriter.Close()
            oWriter.Dispose()
        Next
        Me.Cursor = Nothing
        MessageBox.Show("All files have been decrypted, please read from C:\test\SnapShotGDL\decryptFiles.")
    End Sub

    ''' <summary>
    ''' Counters set to 50 are above the threshold of 6 in GetAspectCount, so no further category is
    ''' picked. The system references are then released, and the object manager and the snapshot
    ''' window are disposed.
    ''' </summary>
    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        For Each Ename In mDicAspectCategory.Keys
            If mDicAspectCount.ContainsKey(Ename) Then
                mDicAspectCount(Ename) = 50
            End If

        Next

        mABBSystem = Nothing

        mABBSystems = Nothing

        mABBAspect = Nothing

        mABBAspects = Nothing
        If Not mObjectManager Is Nothing Then mObjectManager.Dispose()

        If Not mSnapshotWindow Is Nothing Then mSnapshotWindow.Dispose()

    End Sub
End Class
