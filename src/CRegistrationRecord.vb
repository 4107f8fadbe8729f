Imports System.Xml
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports textCodes.RSRWin_textCode

''' <summary>
''' Machine-bound registration record kept as an XML file. Each stored identity field is checked
''' against values read live from the machine, and the whole file is protected by checksums keyed on
''' the serial number.
''' </summary>
Friend NotInheritable Class CRegistrationRecord
    Implements IRegistrationRecord

    ''' <summary>
    ''' This holds RSRWin_Text_Corrupt_START while the record is sound. Any other value makes
    ''' isCorrupt true and names the reason shown to the user.
    ''' </summary>
    Private m_corruptCode As textCodes.RSRWin_textCode

    '---------------- parameters in the file----------
    Private m_expiry As DateTime
    ''' <summary>
    ''' Last day of the unregistered grace period. While unregistered, updateAllowedToRun allows
    ''' runs only while today is strictly before this date.
    ''' </summary>
    Private m_graceExpiry As DateTime
    ''' <summary>
    ''' Date of the last successful save. save sets it to today before computing both checksums,
    ''' which include it as refDate. checkNbLaunchReached compares it with today to count launches
    ''' within one day.
    ''' </summary>
    Private m_dateSaved As DateTime
    ''' <summary>
    ''' Set only by init. checkDateParam rejects it on load if it lies after today.
    ''' </summary>
    Private m_dateCreated As DateTime
    '----------------- private constants ------------------
    Private Const s_defaultGrace As UInteger = 5
    ''' <summary>
    ''' Random grace is this minimum plus a value in 0..range-1, giving 15 to 29 days.
    ''' </summary>
    Private Const s_minRandomGrace As UInteger = 15
    Private Const s_randomGraceRange As UInteger = 15
    ''' <summary>
    ''' init adds random grace only while today is earlier than this cutoff.
    ''' </summary>
    Private Const s_randomEndDate As Date = #4/1/2012#
    ''' <summary>
    ''' An OS version string beginning with this text triggers the expiry cap in innerLoad.
    ''' </summary>
    Private Const s_XPVersionString As String = "5.1"
    ''' <summary>
    ''' On such systems, an expiry more than this many days past today is pulled back to today plus
    ''' 30.
    ''' </summary>
    Private Const s_XPmaxValidityDays As Integer = 30
    ''' <summary>
    ''' Typed UInteger so the launch counter increment stays in UInteger arithmetic.
    ''' </summary>
    Private Const s_uOne As UInteger = 1

    'Future evolution on cli_inst may need the structure rewrite
    '----------------- checks for WMI infos ------------------
    Private m_serialCheck As String = Nothing
    Private m_manufCheck As String = Nothing
    Private m_modelCheck As String = Nothing
    Private m_OSVersion As String = Nothing
    '----------------- infos returned in code ------------------
    Private m_serial As String = Nothing
    Private m_manuf As String = Nothing
    Private m_model As String = Nothing
    Private m_IPN As String = Nothing
    '----------------- checks for cli_inst ------------------
    Private m_installDate As DateTime 'Invariant
    ''' <summary>
    ''' Install information as last recorded in the file. needsVersionTracking compares it with the
    ''' *_check values read from the registry.
    ''' </summary>
    Private m_installMethod As String = Nothing
    Private m_CLIPVersion As String
    Private m_regVersion As String
    '----------------- checks for clip_cli_inst ------------------
    Private m_installDate_check As DateTime
    Private m_installMethod_check As String = Nothing
    Private m_CLIPVersion_check As String = Nothing
    '----- checks for Registry infos -------
    Private m_maxNbLaunch As UInteger = 20
    Private m_nbLaunch As UInteger = 0
    '----------------- checksum & checks ------------------
    Private m_checkSum As String = Nothing
    ''' <summary>
    ''' isEULAAccepted compares the checksum stored in the file with the MD5 of the current EULA
    ''' text. A changed EULA text therefore needs a new acceptance.
    ''' </summary>
    Private m_EULAcheckSumParam As String = Nothing
    Private m_EULAcheckSumCurrent As String = Nothing 'Save is not necessary on readout-based operations

    ''' <summary>
    ''' Replaced by a fresh document on every innerLoad and every prepareSave.
    ''' </summary>
    Private m_Doc As XmlDocument
    '-------------- Authentication Code constants ----------------------
    Private Const c_helpStringBlockSize As Integer = 6
    Private Const c_helpStringLength As Integer = 6 * 6
    ''' <summary>
    ''' Filled from the file's Version element. "1.00" selects ChecksumV1 validation, and an absent
    ''' element selects the older Checksum.
    ''' </summary>
    Friend s_currentVersion As String = Nothing
    Friend s_version_1 As String = "1.00"
    '------------- 
    Private m_requestStopNow As Boolean = False
    ''' <summary>
    ''' A live model name matching any of these regular expressions is obsolete. When setup is
    ''' running, the record is then re-initialised without grace.
    ''' </summary>
    Private m_obsoleteModelsPatterns As String() =
        { _
            "^CF-18.+", _
            "^Latitude D5\d{2}" _
        }

    ''' <summary>
    ''' Builds the record in order: registry install info, machine identity, launch limit, EULA
    ''' hash, obsolescence check, then load. Any failure on the way leaves a corrupt code and skips
    ''' the later steps.
    ''' </summary>
    Friend Sub New(ByVal repair As Boolean)
        Using lb As CLogBlock = New CLogBlock("CRegistrationRecord CTOR (repair='{0}')", repair)
            Dim ret As Boolean
            Dim dlg As frmSerialNumber
            Dim EULAText As String

            ret = False
            ' Today is formatted and parsed back into s_todayInvariant, the reference date that
            ' every date comparison in this class uses.
            Call parseDateString(getDateString(Today), s_todayInvariant)

            If (Not readClipInstallRegistry(m_installDate_check, m_installMethod_check, m_CLIPVersion_check)) Then
                'We are not allowed to read clip_cli_inst but clip installation has succeeded
                'We declare the registration file corrupt
                Call setCorrupt(RSRWin_Text_Corrupt_ClipInstallRegistry, True)
            Else
                ' Marks the record with a non-START code without logging. isCorrupt stays true
                ' until innerLoad or save clears it to RSRWin_Text_Corrupt_START.
                Call setCorrupt(RSRWin_Text_Corrupt_NoInit, False)

                ' If WMI cannot supply serial and manufacturer, the user is asked through a
                ' dialog. Failing both leaves the record corrupt.
                ret = WMI_Read_Infos(m_serialCheck, m_manufCheck, m_modelCheck, m_OSVersion)
                If (Not (ret)) Then
                    LogManagement.logInfo("Failed to get the serial number and the manufacturer of the workstation")
                    dlg = New frmSerialNumber()
                    dlg.ShowDialog()
                    ret = dlg.updateSerialNumber(m_serialCheck, m_manufCheck)
                    ' The loop's read also set the model.
                    m_modelCheck = s_model
                End If

                If Not (ret) Then
                    setCorrupt(RSRWin_Text_CorruptSerialNumberUnreadable, True)
                Else
                    ' Must run before load, because innerLoad rejects a stored NbLaunch at or
                    ' above m_maxNbLaunch.
                    Call readMaxLaunchInRegistry()

                    ' A missing EULA text leaves the current checksum Nothing. If the file also
                    ' has no EULA checksum, the two compare equal in isEULAAccepted.
                    EULAText = getTextEULA()
                    If (EULAText = Nothing) Then
                        m_EULAcheckSumCurrent = Nothing
                    Else
                        m_EULAcheckSumCurrent = checkManagement.getKeyMD5(EULAText)
                    End If

                    ' On an obsolete model during setup, the record is rewritten by init(False):
                    ' no grace, expiry today, launch count zero. The file is not loaded.
                    If (checkObsolescence()) Then
                        If (s_setupInvoked) Then
                            init(False)
                            Exit Sub
                        End If
                    End If

                    ' Setup runs always load in repair mode, so a corrupt file is rebuilt rather
                    ' than rejected.
                    load(repair Or s_setupInvoked)
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Adopts the registry install values as the stored ones and saves. needsVersionTracking turns
    ''' false once the save succeeds.
    ''' </summary>
    Public Function setVersionTrackingSucceeded() As Boolean Implements IRegistrationRecord.setVersionTrackingSucceeded
        m_installDate = m_installDate_check
        m_CLIPVersion = m_CLIPVersion_check
        m_installMethod = m_installMethod_check

        Return save()
    End Function

    ''' <summary>
    ''' True when any of the three stored install values differs from what the registry reports now.
    ''' </summary>
    Friend ReadOnly Property needsVersionTracking() As Boolean
        Get
            Return ((m_installDate <> m_installDate_check) Or _
                    (m_installMethod <> m_installMethod_check) Or _
                    (m_CLIPVersion <> m_CLIPVersion_check))
        End Get
    End Property

    Friend ReadOnly Property InstallDate() As DateTime
        Get
            Return m_installDate
        End Get
    End Property
    Friend ReadOnly Property CLIPVersion() As String
        Get
            Return m_CLIPVersion
        End Get
    End Property

    Private ReadOnly Property RegVersion() As String Implements IRegistrationRecord.RegVersion
        Get
            Return m_regVersion
        End Get
    End Property

    Friend ReadOnly Property InstallMethod() As String
        Get
            Return m_installMethod
        End Get
    End Property

    Friend Property IPN() As String
        Get
            Return m_IPN
        End Get
        Set(ByVal Value As String)
            m_IPN = Value
        End Set
    End Property

    Friend ReadOnly Property manufacturer() As String
        Get
            Return m_manuf
        End Get
    End Property

    Friend ReadOnly Property serialNumber() As String Implements IRegistrationRecord.serialNumber
        Get
            Return m_serial
        End Get
    End Property


    Friend ReadOnly Property model() As String
        Get
            Return m_model
        End Get
    End Property


    ''' <summary>
    ''' The setter saves only on an actual change, so assigning the same date costs no write.
    ''' </summary>
    Friend Property graceExpiry() As DateTime Implements IRegistrationRecord.graceExpiry
        Get
            Return m_graceExpiry
        End Get
        Set(ByVal Value As DateTime)
            If (Value <> m_graceExpiry) Then
                Call logInfo("CRegistrationRecord::graceExpiry updated date needs to be saved")
                m_graceExpiry = Value
                Call save()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Whole days from today to grace expiry, clamped at zero. Expiry three days ahead gives 3, and
    ''' expiry yesterday gives 0 rather than a negative value.
    ''' </summary>
    Friend ReadOnly Property graceDays() As UInteger Implements IRegistrationRecord.graceDays
        Get
            Return CUInt(Math.Max( _
                0L, _
                DateDiff(DateInterval.Day, s_todayInvariant, m_graceExpiry)))
        End Get
    End Property

    Public Property nbLaunch() As UInteger Implements IRegistrationRecord.nbLaunch
        Get
            Return m_nbLaunch
        End Get
        Set(ByVal Value As UInteger)
            m_nbLaunch = Value
        End Set
    End Property

    ''' <summary>
    ''' Strictly after today. init sets expiry to today, so a fresh record is unregistered.
    ''' </summary>
    Friend ReadOnly Property isRegistered() As Boolean Implements IRegistrationRecord.isRegistered
        Get
            Return (m_expiry > s_todayInvariant)
        End Get
    End Property

    ''' <summary>
    ''' Plain string equality, under which Nothing equals Nothing.
    ''' </summary>
    Friend ReadOnly Property isEULAAccepted() As Boolean Implements IRegistrationRecord.isEULAAccepted
        Get
            Dim bRet As Boolean = False

            bRet = (m_EULAcheckSumParam = m_EULAcheckSumCurrent)

            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Corrupt or stop-requested records never run. Registered ones need EULA acceptance, and
    ''' unregistered ones need grace expiry strictly after today.
    ''' </summary>
    Friend ReadOnly Property updateAllowedToRun() As Boolean Implements IRegistrationRecord.updateAllowedToRun
        Get
            Dim bRet As Boolean = False

            If (isCorrupt) Then
            Else
                If (stopNowRequested) Then
                Else
                    If (isRegistered) Then
                        bRet = isEULAAccepted
                    Else
                        bRet = (s_todayInvariant < m_graceExpiry)
                    End If

                    ' The first call on a new day saves the record, which moves dateSaved to today
                    ' and refreshes the checksums.
                    If (m_dateSaved < s_todayInvariant) Then
                        'We need to save the last date the bell rang.
                        Call save()
                    End If
                End If
            End If

            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Records acceptance of the EULA text hashed at construction and persists it.
    ''' </summary>
    Public Function setEULAAgreement() As Boolean Implements IRegistrationRecord.setEULAAgreement
        m_EULAcheckSumParam = m_EULAcheckSumCurrent

        Call save()
    End Function


    Public Property stopNowRequested() As Boolean Implements IRegistrationRecord.stopNowRequested
        Get
            Return m_requestStopNow
        End Get
        Set(ByVal Value As Boolean)
            m_requestStopNow = Value
            Call logInfo("stopNowRequested: set to '{0}'", m_requestStopNow)
        End Set
    End Property

    ''' <summary>
    ''' Setting a new expiry also ends any grace period by moving grace expiry to today, then saves.
    ''' Callers that also need a grace date must set it afterwards.
    ''' </summary>
    Friend Property registrationExpiryDate() As DateTime Implements IRegistrationRecord.registrationExpiryDate
        Set(ByVal Value As DateTime)
            If (Value <> m_expiry) Then
                Call logInfo("CRegistrationRecord::graceExpiry updated registration expiry date needs to be saved")
                m_expiry = Value
                m_graceExpiry = s_todayInvariant
                Call save()
            End If
        End Set
        Get
            Return m_expiry
        End Get
    End Property
    ''' <summary>
    ''' Days elapsed since registration expiry: expired four days ago gives 4, and an expiry today
    ''' or later gives 0.
    ''' </summary>
    Friend ReadOnly Property regDays() As UInteger
        Get
            Dim nd As Long
            nd = DateDiff(DateInterval.Day, m_expiry, s_todayInvariant)
            If (nd > 0) Then
                Return CUInt(nd)
            Else
                Return 0
            End If
        End Get
    End Property

    Friend ReadOnly Property isCorrupt() As Boolean Implements IRegistrationRecord.isCorrupt
        Get
            Return (m_corruptCode <> RSRWin_Text_Corrupt_START)
        End Get
    End Property

    Friend ReadOnly Property corruptCode() As textCodes.RSRWin_textCode Implements IRegistrationRecord.corruptCode
        Get
            Return m_corruptCode
        End Get
    End Property
    ''' <summary>
    ''' Only codes in the range [Corrupt_START, NUMBER) are stored. Anything else becomes
    ''' Corrupt_WrongAssign. Passing Corrupt_START clears the corrupt state.
    ''' </summary>
    Private Sub setCorrupt(ByVal reason As textCodes.RSRWin_textCode, ByVal withLog As Boolean)
        If ((RSRWin_Text_Corrupt_START <= reason) And (reason < RSRWin_Text_NUMBER)) Then
            m_corruptCode = reason
        Else
            m_corruptCode = RSRWin_Text_Corrupt_WrongAssign
        End If
        If (withLog) Then
            Call logError("CRegistrationRecord: corrupt flag is set ({0})", getDefaultText(m_corruptCode))
        End If
    End Sub

    ''' <summary>
    ''' Starts a fresh record bound to the live machine identity with expiry today, so it is
    ''' unregistered. It is then persisted through save.
    ''' </summary>
    Private Function init(ByVal withGrace As Boolean) As Boolean
        Call logInfo("CRegistrationRecord::init (grace flag: '{0}'", withGrace)

        m_serial = m_serialCheck
        m_manuf = m_manufCheck
        m_regVersion = "001"
        m_model = m_modelCheck
        If (withGrace) Then
            ' Default grace is today plus 5 days. Inside the random window this is overwritten
            ' below.
            m_graceExpiry = DateAdd(DateInterval.Day, s_defaultGrace, s_todayInvariant)

            'During a limited period we add random number of grace days
            If (s_todayInvariant < s_randomEndDate) Then
                Call logInfo("CRegistrationRecord::init adding random")

                ' Two random bytes are drawn and only the second is used. For example, byte 200
                ' gives 200 mod 15 = 5, so grace becomes 15 + 5 = 20 days.
                Dim bGrace(1) As Byte
                Dim uGrace As UInteger
                Call System.Security.Cryptography.RandomNumberGenerator.Create().GetBytes(bGrace)
                uGrace = (bGrace(1) Mod s_randomGraceRange)

                m_graceExpiry = DateAdd(DateInterval.Day, uGrace + s_minRandomGrace, s_todayInvariant)
            End If
        Else
            ' Without grace the record is immediately out of grace and its launch counter
            ' restarts.
            m_graceExpiry = s_todayInvariant
            m_nbLaunch = 0
        End If
        m_dateCreated = s_todayInvariant

        m_expiry = s_todayInvariant
        Return save()
    End Function

    ''' <summary>
    ''' With repair, a corrupt file is replaced by init(False) and read again. A sound file is
    ''' rewritten by save so that it carries the current format and checksums.
    ''' </summary>
    Private Function load(ByVal repair As Boolean) As Boolean
        Dim ret As Boolean
        Using lb As CLogBlock = New CLogBlock("CRegistrationRecord::load (repair='{0}'", repair)
            Dim temp As Boolean

            temp = innerLoad()

            If ((isCorrupt) And (repair)) Then
                Call logWarning("CRegistrationRecord::load fixing corruption")
                If (Not (init(False))) Then
                    ret = False
                Else
                    ret = innerLoad()
                End If
            ElseIf (repair) Then

                Call save()
            Else
                ret = temp
            End If
        End Using
        Return ret
    End Function

    ''' <summary>
    ''' Validates the file in a fixed order and stops at the first failure. Each failure leaves a
    ''' corrupt code, except where noted below.
    ''' </summary>
    Private Function innerLoad() As Boolean
        Using lb As CLogBlock = New CLogBlock("CRegistrationRecord::innerLoad")
            Dim st As String
            Dim grace As Date
            Dim stDoc As String

            m_Doc = New XmlDocument()

            st = fileRead()

            'Create of the file if not existing
            If Nothing = st Then
                init(True)
                st = fileRead()
            End If

            Try
                ' The XML parsed from the config path must match the raw text from fileRead.
                ' StrComp returns nonzero when they differ, which counts as True.
                Call m_Doc.Load(s_configFilePath)

                stDoc = m_Doc.OuterXml
                If StrComp(stDoc, st, CompareMethod.Text) Then
                    Call setCorrupt(RSRWin_Text_Corrupt_XML2, True)
                    Exit Function
                End If


                'Read in the standard method.
                If (Not checkStringParam("serialNumber", m_serialCheck, m_serial, RSRWin_Text_Corrupt_Serial, m_Doc)) Then
                    Exit Function
                End If
                If (Not checkStringParam("manufacturer", m_manufCheck, m_manuf, RSRWin_Text_Corrupt_Manuf, m_Doc)) Then
                    Exit Function
                End If
                If (Not checkDateParam("dateCreated", m_dateCreated, RSRWin_Text_Corrupt_CreateDate, m_Doc)) Then
                    Exit Function
                End If
                If (Not checkDateParam("dateSaved", m_dateSaved, RSRWin_Text_Corrupt_SavedDate, m_Doc)) Then
                    Exit Function
                End If

                ' Corruption is cleared only after the identity and date checks pass. Any later
                ' failure sets a new code.
                Call setCorrupt(RSRWin_Text_Corrupt_START, False)
                If (Not readDateParam("expiry", m_expiry, m_Doc)) Then
                    Exit Function
                End If
                If (Not readDateParam("graceExpiry", m_graceExpiry, m_Doc)) Then
                    Exit Function
                End If
                If (Not readStringParam("IPN", m_IPN, m_Doc)) Then
                    Call setCorrupt(RSRWin_Text_Corrupt_XML, True)
                    Exit Function
                End If

                If (Not readStringParam("CLIPVersion", m_CLIPVersion, m_Doc)) Then
                    Call setCorrupt(RSRWin_Text_Corrupt_XML, True)
                    Exit Function
                End If
                If (Not readStringParam("RegVersion", m_regVersion, m_Doc)) Then
                    Call setCorrupt(RSRWin_Text_Corrupt_XML, True)
                    Exit Function
                End If
                If (Not readDateParam("InstallDate", m_installDate, m_Doc)) Then
                    Call setCorrupt(RSRWin_Text_Corrupt_XML, True)
                    Exit Function
                End If
                If (Not readStringParam("InstallType", m_installMethod, m_Doc)) Then
                    Call setCorrupt(RSRWin_Text_Corrupt_XML, True)
                    Exit Function
                End If
                ' The stored count is the number of launches already made on the dateSaved day.
                If (Not readUIntParam("NbLaunch", m_nbLaunch, m_Doc)) Then
                    Call setCorrupt(RSRWin_Text_Corrupt_XML, True)
                    Exit Function
                End If
                If (m_nbLaunch >= m_maxNbLaunch) Then
                    Call logInfo("Authorized maximum daily launch ('{0}') has been reached ", m_maxNbLaunch)
                    Call setCorrupt(RSRWin_Text_Corrupt_MaxLaunch, True)
                    Exit Function
                End If
                ' The EULA checksum is optional. Its absence only means no acceptance was
                ' recorded.
                Call readStringParam("EULAChecksum", m_EULAcheckSumParam, m_Doc)
                If (m_EULAcheckSumParam = Nothing) Then
                    Call logInfo("EULA checksum param = null;License contract never accepted")
                End If

                'Version block----------------------------------------------------------
                Call readStringParam("Version", s_currentVersion, m_Doc)
                ' The file version decides which checksum element is required and which algorithm
                ' recomputes it. An unknown version is treated as a checksum failure.
                Select Case s_currentVersion
                    Case s_version_1
                        If (Not readStringParam("ChecksumV1", m_checkSum, m_Doc)) Then
                            Call setCorrupt(RSRWin_Text_Corrupt_XML, True)
                            Exit Function
                        End If
                        If (m_checkSum <> getChecksumV1()) Then
                            Call setCorrupt(RSRWin_Text_Corrupt_Checksum, True)
                        End If

                    Case Nothing
                        If (Not readStringParam("Checksum", m_checkSum, m_Doc)) Then
                            Call setCorrupt(RSRWin_Text_Corrupt_XML, True)
                            Exit Function
                        End If
                        If (m_checkSum <> getChecksumV0()) Then
                            Call setCorrupt(RSRWin_Text_Corrupt_Checksum, True)
                        End If

                    Case Else
                        'Unrecognized version
                        Call setCorrupt(RSRWin_Text_Corrupt_Checksum, True)

                End Select

                ' On non-client runs, an unregistered grace period reaching beyond today plus 5 is
                ' trimmed. For example, grace 20 days ahead becomes 5 days ahead, and the change
                ' is saved.
                grace = DateAdd(DateInterval.Day, s_defaultGrace, s_todayInvariant)
                If ((Not (s_clientInvoked)) And (Not isRegistered) And (grace < graceExpiry)) Then
                    m_graceExpiry = grace
                    Call save()
                End If

                'XP computer max validy date adjustment
                If (1 = InStr(m_OSVersion, s_XPVersionString, CompareMethod.Text)) Then
                    Call logInfo("XP system detected")
                    ' Positive when expiry is later than today plus 30 days. Only then is it
                    ' capped and saved.
                    If (DateDiff(DateInterval.Day, s_todayInvariant.AddDays(s_XPmaxValidityDays), m_expiry) > 0) Then

                        m_expiry = s_todayInvariant.AddDays(s_XPmaxValidityDays)
                        Call save()
                        Call logInfo("expiry adjusted")
                    End If
                End If
            Catch ex As Exception
                Call logException(ex, "CRegistrationRecord::innerLoad")
                Call setCorrupt(RSRWin_Text_Corrupt_XML, True)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Reads the named element, and it must equal the live value. A match copies it into dest, and
    ''' a mismatch sets corruptCode. If the read itself fails, False is returned with the corrupt
    ''' state unchanged.
    ''' </summary>
    Private Function checkStringParam( _
            ByVal name As String, _
            ByVal checkVal As String, _
            ByRef dest As String, _
            ByVal corruptCode As textCodes.RSRWin_textCode, _
            ByVal doc As XmlDocument) As Boolean

        Dim st As String = Nothing

        checkStringParam = False

        If (readStringParam(name, st, m_Doc)) Then
            If (st = checkVal) Then
                dest = st
                checkStringParam = (True)
            Else
                Call setCorrupt(corruptCode, True)
                checkStringParam = (False)
            End If
        End If
    End Function

    ''' <summary>
    ''' Accepts a stored date only when it is today or earlier. A future date sets corruptCode. A
    ''' failed read returns False with the corrupt state unchanged.
    ''' </summary>
    Private Function checkDateParam( _
        ByVal name As String, _
        ByRef dest As Date, _
        ByVal corruptCode As textCodes.RSRWin_textCode, _
        ByVal doc As XmlDocument) As Boolean

        Dim d As Date

        checkDateParam = False

        If (readDateParam(name, d, m_Doc)) Then
            If (s_todayInvariant >= d) Then
                dest = d
                checkDateParam = (True)
            Else
                Call setCorrupt(corruptCode, True)
                checkDateParam = (False)
            End If
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the whole document from the fields, appends both checksums and writes the file. A
    ''' successful write clears the corrupt state, and any failure sets Corrupt_SaveFailed.
    ''' </summary>
    Friend Function save() As Boolean
        Dim ret As Boolean
        Using (New CLogBlock("CRegistrationRecord::save"))
            Try
                ret = False
                Dim saveDate As DateTime = m_dateSaved

                ' Must precede the checksum calls, because both checksums include m_dateSaved.
                m_dateSaved = s_todayInvariant

                If (prepareSave()) Then
                    'Prepare checksum
                    m_checkSum = getChecksumV0()
                    ' Both checksum elements are written so the file validates under either
                    ' version branch of innerLoad.
                    Call XMLManagement.addParam("Checksum", m_checkSum, m_Doc)

                    m_checkSum = getChecksumV1()
                    Call XMLManagement.addParam("ChecksumV1", m_checkSum, m_Doc)
                    Try
                        If (fileSave(m_Doc.OuterXml)) Then
                            Call m_Doc.Save(s_configFilePath)

                            ' Administrators widen the file's permissions so that later non-admin
                            ' runs can rewrite it.
                            If (isUserInAdminGroup()) Then
                                Call addFullAccessToWorld(s_configFilePath)
                            End If
                            ret = True
                            Call setCorrupt(RSRWin_Text_Corrupt_START, False)
                        End If
                    Catch ex As Exception
                        Call logException(ex, "CRegistrationRecord::save")
                    End Try
                Else
                    ' Restores the previous saved date when nothing was written, so checksums stay
                    ' consistent with the file on disk.
                    m_dateSaved = saveDate
                End If
            Catch ex As UnauthorizedAccessException
                LogManagement.logException(ex, "CRegistrationRecord::save")
                LogManagement.logError("saving registration record failed due to file permission problem, please run rsrwin.exe directly to try to fix (Tm090418)")
                setCorrupt(RSRWin_Text_Corrupt_SaveFailed, True)
            Catch ex As Exception
                LogManagement.logException(ex, "CRegistrationRecord::save")
                setCorrupt(RSRWin_Text_Corrupt_SaveFailed, True)
            End Try
            ' Whenever the record is still corrupt after the attempt, the user sees the reason in
            ' a critical message box.
            If (isCorrupt) Then
                Call msgBoxWithLog(m_corruptCode, Nothing, MsgBoxStyle.Critical)
            End If
        End Using
        Return ret
    End Function

    ''' <summary>
    ''' The Version element is written as "1.00", so the next load validates ChecksumV1.
    ''' </summary>
    Private Function prepareSave() As Boolean

        m_Doc = New XmlDocument()

        m_Doc.AppendChild(m_Doc.CreateElement("rec"))

        Call addParam("Version", s_version_1, m_Doc)

        Call addParam("graceExpiry", getDateString(graceExpiry), m_Doc)
        Call addParam("expiry", getDateString(registrationExpiryDate), m_Doc)
        Call addParam("dateCreated", getDateString(m_dateCreated), m_Doc)
        Call addParam("dateSaved", getDateString(m_dateSaved), m_Doc)

        Call addParam("serialNumber", serialNumber, m_Doc)
        Call addParam("manufacturer", manufacturer, m_Doc)
        Call addParam("IPN", IPN, m_Doc)

        Call addParam("InstallDate", getDateString(m_installDate), m_Doc)
        Call addParam("InstallType", m_installMethod, m_Doc)
        Call addParam("CLIPVersion", CLIPVersion, m_Doc)
        Call addParam("RegVersion", RegVersion, m_Doc)

        Call addParam("NbLaunch", nbLaunch.ToString(), m_Doc)

        Call addParam("EULAChecksum", m_EULAcheckSumParam, m_Doc)

        Return (True)
    End Function

    ''' <summary>
    ''' Carries the fields hashed by the older checksum and by the registration query. getKey
    ''' combines their concatenation with the serial number.
    ''' </summary>
    Private Class CCheckInfoV0
        Friend m_serial As String
        Friend m_manuf As String
        Friend m_ipn As String
        Friend m_refDate As DateTime
        Friend m_clipVersion As String
        Friend m_regVersion As String
        Friend m_installMethod As String
        Friend m_language As String 'Invariant
        Friend m_installDate As DateTime 'Invariant
        ''' <summary>
        ''' Uses the global s_ClipLNG rather than m_language, so the language assigned by callers
        ''' has no effect here.
        ''' </summary>
        Friend Function getCheck() As String
            Dim s As String
            s = m_serial + _
                m_manuf + _
                m_ipn + _
                getDateString(m_refDate) + _
                m_clipVersion + _
                m_regVersion + _
                m_installMethod + _
                s_ClipLNG + _
                getDateString(m_installDate)

            Return checkManagement.getKey(s, m_serial)
        End Function

        ''' <summary>
        ''' Builds the registration query string. It carries the same values that are hashed,
        ''' followed by the resulting key.
        ''' </summary>
        Friend Function getQueryFragment() As String
            Return ( _
                "?PCSerial=" + _
                m_serial + _
                "&PCManuf=" + _
                m_manuf + _
                "&IPN=" + _
                m_ipn + _
                "&PCDate=" + _
                getDateString(m_refDate) + _
                "&Clip_ver=" + _
                m_clipVersion + _
                "&Reg_ver=" + _
                m_regVersion + _
                "&Clip_inst=" + _
                m_installMethod + _
                "&Clip_lng=" + _
                s_ClipLNG + _
                "&Inst_Date=" + _
                getDateString(m_installDate) + _
                "&key=" + _
                getCheck())
        End Function
    End Class

    ''' <summary>
    ''' Extends the older checksum with the record's dates, launch count and format version.
    ''' </summary>
    Private Class CCheckInfoV1
        Inherits CCheckInfoV0

        Friend m_expiryDate As String
        Friend m_graceDate As String
        Friend m_createdDate As String
        Friend m_nbLaunch As String
        Friend m_versionRegistration As String
        ''' <summary>
        ''' Overloads hides the base getCheck with the same signature. Because getChecksumV1 calls
        ''' it through a CCheckInfoV1 variable, this version runs.
        ''' </summary>
        Friend Overloads Function getCheck() As String
            Dim s As String
            s = m_versionRegistration + _
                m_graceDate + _
                m_expiryDate + _
                m_createdDate + _
                m_serial + _
                m_manuf + _
                m_ipn + _
                getDateString(m_refDate) + _
                m_clipVersion + _
                m_regVersion + _
                m_installMethod + _
                m_language + _
                m_nbLaunch + _
                getDateString(m_installDate)

            Return checkManagement.getKey(s, m_serial)
        End Function

    End Class

    '-------------------------------------------------------------------------
    'Function:
    '	getChecksumV0
    'Description:
    '	Create checksum of all relevant parts of the class
    'Returns:
    ' check String
    '
    Private Function getChecksumV0() As String
        ' m_language is left unset because the older check reads s_ClipLNG directly.
        Dim chkinfo As New CCheckInfoV0()

        With chkinfo
            .m_serial = m_serial
            .m_manuf = m_manuf
            .m_ipn = m_IPN
            .m_refDate = m_dateSaved
            .m_clipVersion = m_CLIPVersion
            .m_regVersion = m_regVersion
            .m_installMethod = m_installMethod
            .m_installDate = m_installDate
        End With

        Return chkinfo.getCheck()
    End Function

    ''' <summary>
    ''' Covers NbLaunch and all stored dates, so every change to them must be followed by save or
    ''' the next load fails the checksum.
    ''' </summary>
    Private Function getChecksumV1() As String
        Dim chkinfo As New CCheckInfoV1()

        With chkinfo
            .m_serial = m_serial
            .m_manuf = m_manuf
            .m_ipn = m_IPN
            .m_refDate = m_dateSaved
            .m_clipVersion = m_CLIPVersion
            .m_regVersion = m_regVersion
            .m_installMethod = m_installMethod
            .m_installDate = m_installDate
            ' A Nothing string adds nothing to the concatenation in getCheck.
            .m_language = Nothing

            .m_expiryDate = getDateString(m_expiry)
            .m_graceDate = getDateString(m_graceExpiry)
            .m_createdDate = getDateString(m_dateCreated)
            .m_nbLaunch = m_nbLaunch.ToString()
            .m_versionRegistration = s_version_1

        End With

        Return chkinfo.getCheck()
    End Function

    ''' <summary>
    ''' Appends the uppercased key of str to str and keeps the first 36 characters. These are
    ''' shuffled in blocks of six. The result is returned only if unshuffling reproduces the input,
    ''' otherwise Nothing.
    ''' </summary>
    Private Function getHelpLineString(ByVal str As String) As String
        Dim fullString As String
        Dim bloc6 As String
        Dim shuffled18 As String
        Dim unShuffled18 As String = Nothing

        fullString = str + UCase(getKey(str, m_serial))

        bloc6 = Mid(fullString, 1, c_helpStringLength)

        shuffled18 = shuffleString(bloc6, c_helpStringBlockSize)

        unShuffled18 = unShuffleString(shuffled18, c_helpStringBlockSize)

        If (unShuffled18 <> bloc6) Then
            shuffled18 = Nothing
        End If

        Return (shuffled18)
    End Function

    ''' <summary>
    ''' Logs the 36-character code as six dash-separated groups of six.
    ''' </summary>
    Private Sub logHelpLineString(ByVal context As String, ByVal s As String)
        Call logInfo("{0} '{1}-{2}-{3}-{4}-{5}-{6}'", _
            context, _
            Mid(s, 1, 6), _
            Mid(s, 7, 6), _
            Mid(s, 13, 6), _
            Mid(s, 19, 6), _
            Mid(s, 25, 6), _
            Mid(s, 31, 6) _
        )
    End Sub

    ''' <summary>
    ''' Reverses the shuffle, then splits off the first payloadLength characters as the payload. The
    ''' remainder must equal the leading characters of the uppercased key of the payload, or Nothing
    ''' is returned.
    ''' </summary>
    Private Function getHelpLineReply( _
        ByVal str As String, _
        ByVal payloadLength As Integer) As String

        Dim key As String
        Dim keyBloc As String
        Dim uncryptedString As String
        Dim unShuffled18 As String
        Dim payload As String
        Dim ret As String = Nothing

        unShuffled18 = unShuffleString(UCase(str), 6)

        payload = Mid(unShuffled18, 1, payloadLength)
        uncryptedString = Mid(unShuffled18, payloadLength + 1)

        key = UCase(checkManagement.getKey(payload, m_serial))
        keyBloc = Mid(key, 1, uncryptedString.Length)

        If (0 = StrComp(keyBloc, uncryptedString, CompareMethod.Binary)) Then
            ret = payload
        Else
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Without tracking info, the registration endpoint is used with the stored IPN source and
    ''' manufacturer. With tracking info, the version-tracking endpoint is used with the IPN and
    ''' additional info it carries.
    ''' </summary>
    Private Function getQueryURL(ByVal trackInfo As CTrackingInfo) As String Implements IRegistrationRecord.getQueryURL
        Dim qinfo As CCheckInfoV0
        Dim ret As String
        If (trackInfo Is Nothing) Then
            ret = "https://registration.example/registrations/clip_interface.php"

        Else
            ret = "http://registration.example/registrations/vtrack.php"
        End If
        If (s_regServerURL IsNot Nothing) Then
            ' A configured server replaces everything before "/registrations/", keeping the path
            ' and script name.
            ret = s_regServerURL & Mid(ret, InStr(ret, "/registrations/"))
        End If


        qinfo = New CCheckInfoV0()

        With qinfo

            .m_serial = m_serial
            .m_refDate = s_todayInvariant
            ' Install values come from the registry checks, so the server sees the installation as
            ' it is now, not as last stored.
            .m_clipVersion = m_CLIPVersion_check
            .m_regVersion = m_regVersion
            .m_installMethod = m_installMethod_check
            .m_installDate = m_installDate_check
            .m_language = s_ClipLNG
            If (trackInfo Is Nothing) Then
                .m_ipn = s_IPN
                .m_manuf = m_manuf
            Else
                .m_ipn = trackInfo.m_IPN
                .m_manuf = trackInfo.m_AdditionalInfo
            End If


        End With
        ret &= qinfo.getQueryFragment()

        Return ret
    End Function


    ''' <summary>
    ''' Recomputes the key over the four reply fields concatenated in order and keyed by serial. The
    ''' reply is accepted only on an exact match.
    ''' </summary>
    Function checkServerReply( _
        ByVal status As String, _
        ByVal stRegExpiry As String, _
        ByVal stGraceExpiry As String, _
        ByVal stUserInfo As String, _
        ByVal key As String) As Boolean Implements IRegistrationRecord.checkServerReply

        Dim st As String
        st = getKey(status + stRegExpiry + stGraceExpiry + stUserInfo, m_serial)
        Return (st = key)
    End Function

    Private Function getAuthenticationCode() As String Implements IRegistrationRecord.getAuthenticationCode
        Dim authcode As String
        Dim contextLine As String
        Dim replyPayload As String
        ' The context is the live version, "001", the install method code, the install date code
        ' and today's date code, in that order.
        contextLine = _
            m_CLIPVersion_check & _
            Mid("001", 1, 3) & _
            getInstallMethodCode(m_installMethod_check) & _
            getDateCode(m_installDate_check) & _
            getDateCode(s_todayInvariant)

        authcode = getHelpLineString(contextLine)
        Call logHelpLineString("auth code", authcode)

        replyPayload = getHelpLineReply( _
                    authcode, _
                    contextLine.Length)

        If (replyPayload <> contextLine) Then
        End If

        Return (authcode)
    End Function

    ''' <summary>
    ''' A valid code carries an 18-character payload of three six-character date codes: registration
    ''' expiry at position 1, grace expiry at 7 and server date at 13.
    ''' </summary>
    Public Function takeHelpLineCode(ByVal code As String) As Boolean Implements IRegistrationRecord.takeHelpLineCode
        Using (New CLogBlock("takeHelpLineCode"))
            Dim s As String
            Dim certOK As Boolean, graceOK As Boolean, serverOK As Boolean
            Dim certExpiry As Date, graceExpiry As Date, serverDate As Date

            s = getHelpLineReply( _
                          code, _
                           18)

            If (Nothing <> s) Then
                serverDate = s_todayInvariant
                graceExpiry = s_todayInvariant
                certExpiry = s_todayInvariant

                Call logInfo("Registration date :")
                certOK = dateFromHelpLineString(s, 1, certExpiry)
                Call logInfo("Grace date :")
                graceOK = dateFromHelpLineString(s, 7, graceExpiry)
                Call logInfo("Server date :")
                serverOK = dateFromHelpLineString(s, 13, serverDate)

                If ((certOK) And (graceOK) And (serverOK)) Then
                    ' The server date must be within one day of today. For example, a server date
                    ' one day ahead passes, but two days ahead marks the record corrupt.
                    If (1 >= Math.Abs(DateDiff(DateInterval.Day, s_todayInvariant, serverDate))) Then
                        takeHelpLineCode = True
                        m_nbLaunch = 0

                        ' Expiry is set before grace, because the expiry setter moves grace to
                        ' today. The grace assignment then restores the received date.
                        registrationExpiryDate = certExpiry
                        Me.graceExpiry = graceExpiry
                    Else
                        setCorrupt(RSRWin_Text_Corrupt_ServerDate, True)
                        takeHelpLineCode = False
                    End If
                Else
                    takeHelpLineCode = False
                End If
            End If
        End Using
    End Function
    ''' <summary>
    ''' Parses the six characters at startPos as a date code. An exception is logged and yields
    ''' False.
    ''' </summary>
    Private Function dateFromHelpLineString(ByVal str As String, ByVal startPos As Integer, ByRef d As Date) As Boolean
        Dim ex As Exception
        Dim ret As Boolean

        Try
            Dim dateString As String
            dateString = Mid(str, startPos, 6)
            ret = parseDateCode(dateString, d)

        Catch ex

            Call logException(ex, "dateFromHelpLineString '{0}', '{1}'", str, startPos)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Counts launches per day. The first launch on a new day resets the count to zero, and each
    ''' later launch that day increments it and saves.
    ''' </summary>
    Public Function checkNbLaunchReached() As Boolean Implements IRegistrationRecord.checkNbLaunchReached
        Using (New CLogBlock("checkNbLaunch"))
            checkNbLaunchReached = False
            If (0 = Math.Abs(DateDiff(DateInterval.Day, s_todayInvariant, m_dateSaved))) Then
                ' With a limit of 20, the call that raises the count from 19 to 20 reports the
                ' limit reached.
                m_nbLaunch = s_uOne + m_nbLaunch
                If (m_nbLaunch >= m_maxNbLaunch) Then
                    'Max nblaunch reached : corruption beak all updates
                    Call logInfo("Authorized maximum daily launch ('{0}') has been reached ", m_maxNbLaunch)

                    checkNbLaunchReached = True
                    ' Save the increment on disk
                    Call save()

                    ' Set Registration Record Corrupted for max Launch
                    Call setCorrupt(RSRWin_Text_Corrupt_MaxLaunch, True)
                    ' Warn User by Message Box
                    Call msgBoxWithLog(m_corruptCode, Nothing, MsgBoxStyle.Critical)
                Else
                    Call save()
                End If

            Else
                ' A launch on a new day restarts the count, and save moves dateSaved to today.
                m_nbLaunch = 0
                Call save()
            End If
        End Using
    End Function

    ''' <summary>
    ''' Returns True at the first pattern that matches the live model name.
    ''' </summary>
    Private Function checkObsolescence() As Boolean
        Using (New CLogBlock("checkObsolescence"))
            Dim res As Match
            checkObsolescence = False
            For Each obsoleteModel As String In m_obsoleteModelsPatterns
                res = Regex.Match(m_modelCheck, obsoleteModel)
                If (res.Success) Then
                    Call logWarning("Model '{0}' is obsolete according to pattern '{1}'", m_modelCheck, obsoleteModel)

                    checkObsolescence = True
                    Exit For
                End If
            Next
        End Using
    End Function

    ''' <summary>
    ''' Reads an optional per-day launch limit under HKEY_LOCAL_MACHINE. A value is used only when
    ''' it is below the current limit. If the key is missing, the call on Nothing throws and the
    ''' catch keeps the default.
    ''' </summary>
    Private Sub readMaxLaunchInRegistry()
        Using (New CLogBlock("readMaxLaunchInRegistry"))
            Try
                Dim Clip_SubKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\OBBEMEX SA\CLIP\4.00")

                Dim value As Double = m_maxNbLaunch
                If (Clip_SubKey.GetValue("maxNbLaunch") IsNot Nothing) Then
                    'This value is in registry
                    Dim uMaxNbLaunchInRegistry As UInteger
                    uMaxNbLaunchInRegistry = Val(Clip_SubKey.GetValue("maxNbLaunch").ToString())

                    If (uMaxNbLaunchInRegistry < m_maxNbLaunch) Then
                        Call logInfo("readMaxLaunchInRegistry : a value has been set in the registry '{0}'. We will use it", uMaxNbLaunchInRegistry)
                        m_maxNbLaunch = uMaxNbLaunchInRegistry
                    End If
                End If

            Catch ex As Exception
                Call logException(ex, "readMaxLaunchInRegistry")
            End Try
        End Using
    End Sub

End Class
