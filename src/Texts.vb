#Region "imports"

Imports Microsoft.Win32
Imports System.IO 'for proper handling of text files

Imports System.Globalization 'for CultureInfo

#End Region

Module textCodes '#MOD_INFO# [RSR] textCodes
    ''' <summary>
    ''' This object is the database containing the text.
    ''' </summary>
    ''' <remarks></remarks>
    Private s_textBase As CTextBase = Nothing

#Region "textBase"
    ''' <summary>
    ''' Each relative path begins with a backslash because it is concatenated to the assembly folder
    ''' with no separator added.
    ''' </summary>
    Private Const s_TextsDirRelative As String = "\..\..\Data\Appli\Location\RsrWin\Texts" '#CONST:IMP#
    Private Const s_TextsDirIDERelative As String = "\Texts" '#CONST:IMP#
    Private Const s_TextsDirIDEDebugRelative As String = "\..\Texts" '#CONST:IMP#
    Private Const s_TextsDirDevProductionRelative As String = "\Texts" '#CONST:IMP#
    ''' <summary>
    ''' This is a file-name pattern with a wildcard, not a literal file name.
    ''' </summary>
    Private Const s_fileNameEULA As String = "\CLIP_License*.txt" '#CONST:IMP#

    ''' <summary>
    ''' Constant containing the string with the command line to start process IExplore on windows.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const s_IExplore As String = "IExplore.exe" '#CONST:IMP#

    ''' <summary>
    ''' Get a reference on the CTextBase instance containing the data.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getTextBase() As CTextBase '#MTH_INFO# CTextBase getTextBase
        ' Built once on the first call to any function of this module. Every later call returns
        ' the same instance, with its language already chosen.
        If (s_textBase Is Nothing) Then
            ' First-time inititialization
            Dim languageTrigram As String
            ' The folder must be known before construction, because the constructor writes
            ' defTexts.xml into it.
            Dim textsDirectoryPath As String = getTextsDirectory()
            ' Construction must come first: the French LanguageInfo used just below exists only
            ' after the constructor has registered it.
            s_textBase = New CTextBase(textsDirectoryPath)

            ' default language -> French
            languageTrigram = s_textBase.getLanguageInfo(RSRWin_textCode.RSRWin_Text__LNG_FR).m_trigram

            ' check if any in the registry
            Try
                Using rkClip As RegistryKey = Registry.LocalMachine.OpenSubKey(s_ClipRegistryKey)
                    ' The value must be a trigram registered in CTextBase, such as "FR". Any other
                    ' value makes setCurrentLanguage return False and leaves no language selected.
                    languageTrigram = rkClip.GetValue("langue").ToString()
                End Using
            Catch ex As Exception
                ' Execution continues with French; the failure is only logged.
                logError("getTextBase impossible to get the language. Use default FR.")

                ' Reassigns the French trigram set before the Try, so the fallback holds whichever
                ' statement failed.
                languageTrigram = s_textBase.getLanguageInfo(RSRWin_textCode.RSRWin_Text__LNG_FR).m_trigram
            End Try

            ' Now set the language
            s_textBase.setCurrentLanguage(languageTrigram)
        End If
        Return s_textBase
    End Function

    ''' <summary>
    ''' Alter the current language of the textBase
    ''' </summary>
    ''' <param name="lgnTrigram">the language code (trigram) of the desired language</param>
    ''' <returns>True if success, false if the language code is invalid (ie not a valid language code)</returns>
    ''' <remarks></remarks>
    Friend Function setCurrentLanguage(ByVal lgnTrigram As String) As Boolean '#MTH_INFO# Boolean setCurrentLanguage
        ' Any call here first triggers the one-time initialisation in getTextBase. The registry
        ' language is therefore loaded before this one replaces it.
        Return getTextBase.setCurrentLanguage(lgnTrigram)
    End Function

    ''' <summary>
    ''' Return the string to use for a given message.
    ''' </summary>
    ''' <param name="code"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function getText(ByVal code As RSRWin_textCode) As String '#MTH_INFO# String getText(RSRWin_textCode code)
        ' Codes absent from the loaded translation file come back as the marked default text
        ' rather than failing.
        Return getTextBase.getText(code)
    End Function

    ''' <summary>
    ''' Return the default text, ie the text to use as a bookmark in the production code
    ''' </summary>
    ''' <param name="code"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function getDefaultText(ByVal code As RSRWin_textCode) As String '#MTH_INFO# String getDefaultText(RSRWin_textCode code)
        Return getTextBase.getDefaultText(code)
    End Function

    ''' <summary>
    ''' Return the language info to use for a given message.
    ''' </summary>
    ''' <param name="code"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function getLanguageInfo(ByVal code As RSRWin_textCode) As CTextBase.LanguageInfo '#MTH_INFO# CTextBase.LanguageInfo getLanguageInfo(RSRWin_textCode code)
        ' KeyNotFoundException for any code other than a registered language, including LNG_START
        ' and LNG_END.
        Return getTextBase.getLanguageInfo(code)
    End Function

    ''' <summary>
    ''' Find the folder containing the translation files, trying the installed location first,
    ''' then the development locations.
    ''' </summary>
    ''' <returns>The path of the texts folder, Nothing if none was found</returns>
    ''' <remarks></remarks>
    Friend Function getTextsDirectory() As String '#MTH_INFO# String getTextsDirectory
        Dim result As String = Nothing
        Dim assemblyDir As String = getAssemblyDir()
        Dim ideDir As String = assemblyDir & s_TextsDirIDERelative
        Dim ideDebugDir As String = assemblyDir & s_TextsDirIDEDebugRelative
        Dim devProductionDir As String = assemblyDir & s_TextsDirDevProductionRelative
        Dim installedDir As String = assemblyDir & s_TextsDirRelative
        Dim message As String

        ' The first existing folder wins. The installed location is tried before the development
        ' ones. Example: with the assembly in D:\A\B\Bin, the installed candidate resolves to
        ' D:\A\Data\Appli\Location\RsrWin\Texts.
        For Each candidate As String In New String() {installedDir, ideDir, ideDebugDir, devProductionDir}
            If folderExists(candidate) Then
                result = candidate
                Return result
            End If
        Next

        message = "Installation problem: texts folder not found, translations cannot be provided"
        ' The message cannot be translated, since the text base depends on the folder that was not
        ' found.
        untranslatedMsgBoxWithLog(message, Nothing, MsgBoxStyle.Exclamation)
        ' Nothing is returned here; the caller still constructs the text base with it.
        Return result
    End Function

#End Region
#Region "AUP_TermsAndConditions"

    ''' <summary>
    ''' Launch the default internet explorer to display the license agreement.
    ''' </summary>
    ''' <returns>true in case the file was found and successfully run, false in error case</returns>
    ''' <remarks></remarks>
    Friend Function launchDisplayUserLicense() As Boolean '#MTH_INFO# Boolean launchDisplayUserLicense
        Dim result As Boolean = True
        If Not File.Exists(getEULAPath()) Then
            logError("CTextBase: File does not exists ({0})", getEULAPath())
            result = False
        Else
            ' Returns as soon as the process is started; it does not wait for the page to be
            ' closed. The path is quoted, as it may hold spaces.
            Diagnostics.Process.Start(s_IExplore, """" & getEULAPath() & """")
        End If
        ' False only when the licence file does not exist.
        Return result
    End Function

    ''' <summary>
    ''' Get the path of the EULA file currently used.
    ''' </summary>
    ''' <returns>The path of the file currently used to store the EULA</returns>
    ''' <remarks></remarks>
    Friend Function getEULAPath() As String '#MTH_INFO# String getEULAPath
        ' The path is computed afresh on every call, so each use in this module resolves it again.
        Return CLIP_INCIDENT_Tools.getTranslatedFilePath(s_fileNameEULA)
    End Function

    ''' <summary>
    ''' Get the text containing the EULA agreement.
    ''' </summary>
    ''' <returns>A text containing the EULA agreement</returns>
    ''' <remarks></remarks>
    Friend Function getTextEULA() As String '#MTH_INFO# String getTextEULA
        Dim result As String = Nothing
        If Not File.Exists(getEULAPath()) Then
            logError("CTextBase: File does not exists ({0})", getEULAPath())
        Else
            ' File.OpenText decodes as UTF-8 unless a byte order mark names another encoding, so
            ' the licence file must be saved accordingly.
            Dim sr As StreamReader = File.OpenText(getEULAPath())
            result = sr.ReadToEnd()
            sr.Close()
        End If
        ' Nothing when the licence file is missing.
        Return result
    End Function


#End Region

#Region "definitions" '#MEM_REGION#

    ''' <summary>
    ''' List of the possible message text the program can display.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Enum RSRWin_textCode ' This enum must match the enum declared in CLIP_00.cH +1. [CLM] 
        ' *****************************************************************************************
        ' * Register information messages according to language
        ' *****************************************************************************************
        RSRWin_Text__LNG_START

        ''' <summary>
        ''' Members take implicit values counted from 0, so LNG_AL is 1, LNG_FR is 11 and
        ''' ImmediateStop is 27. Inserting a member anywhere renumbers every member after it. Every
        ''' language between LNG_START and LNG_END needs an addLanguageInfo call in CTextBase.New,
        ''' or getLanguageInfo throws for it.
        ''' </summary>
        RSRWin_Text__LNG_AL
        RSRWin_Text__LNG_BR
        RSRWin_Text__LNG_CO
        RSRWin_Text__LNG_CN
        RSRWin_Text__LNG_CNT
        RSRWin_Text__LNG_CR
        RSRWin_Text__LNG_CZ
        RSRWin_Text__LNG_DK
        RSRWin_Text__LNG_EL
        RSRWin_Text__LNG_FI
        RSRWin_Text__LNG_FR
        RSRWin_Text__LNG_GB
        RSRWin_Text__LNG_HG
        RSRWin_Text__LNG_IT
        RSRWin_Text__LNG_JP
        RSRWin_Text__LNG_NG
        RSRWin_Text__LNG_NL
        RSRWin_Text__LNG_PL
        RSRWin_Text__LNG_PO
        RSRWin_Text__LNG_RO
        RSRWin_Text__LNG_RU
        RSRWin_Text__LNG_SD
        RSRWin_Text__LNG_SL
        RSRWin_Text__LNG_SP
        RSRWin_Text__LNG_TR

        RSRWin_Text__LNG_END

        ' *****************************************************************************************
        RSRWin_Text_ImmediateStop

        ' *****************************************************************************************
        ' Corruption messages
        ' *****************************************************************************************
        RSRWin_Text_Corrupt_START
        ''' <summary>
        ''' Marker codes such as Corrupt_START and Corrupt_END get no default text. getText on any
        ''' code without an addDefText call throws from getDefaultText, because a file translation
        ''' can only be loaded for codes that have an ID.
        ''' </summary>
        RSRWin_Text_Corrupt_NoInit
        RSRWin_Text_Corrupt_ClipInstallRegistry
        RSRWin_Text_Corrupt_WrongAssign
        RSRWin_Text_Corrupt_WrongConvert
        RSRWin_Text_Corrupt_CreateDate
        RSRWin_Text_Corrupt_SavedDate
        RSRWin_Text_Corrupt_SaveFailed
        RSRWin_Text_Corrupt_ServerDate
        RSRWin_Text_Corrupt_Serial
        RSRWin_Text_Corrupt_Manuf
        RSRWin_Text_Corrupt_Checksum
        RSRWin_Text_Corrupt_XML
        RSRWin_Text_Corrupt_XML2
        RSRWin_Text_Corrupt_MaxLaunch
        RSRWin_Text_CorruptSerialNumberUnreadable
        RSRWin_Text_Corrupt_END

        ' *****************************************************************************************
        ' Messages displayed in main window
        ' *****************************************************************************************
        RSRWin_Text_Main_Caption
        RSRWin_Text_Main_RegistrationRequired
        RSRWin_Text_Main_DaysRemaining
        RSRWin_Text_Main_RegisterLater
        RSRWin_Text_Main_CloseCLIP
        RSRWin_Text_Main_Close
        RSRWin_Text_Main_RegisterNow
        RSRWin_Text_Main_Success
        RSRWin_Text_Main_TokenRequest
        RSRWin_Text_Main_Accept_License
        RSRWin_Text_Main_Print_License
        RSRWin_Text_Main_Refuse_License
        RSRWin_Text_Main_LicenseAgreement
        RSRWin_Text_Main_ProcessingApplication

        ' ******************************************************************************************
        ' Token
        ' ******************************************************************************************
        RSRWin_Text_Token_InsertToken
        RSRWin_Text_Token_NoToken

        ' ******************************************************************************************
        ' HelpDesk registration
        ' ******************************************************************************************
        RSRWin_Text_Helpdesk_CallHelpDesk_PhoneRegistration
        RSRWin_Text_Helpdesk_ProvideLastDVDLetter
        RSRWin_Text_Helpdesk_ProvideInvoice
        RSRWin_Text_Helpdesk_SerialNumber
        RSRWin_Text_Helpdesk_ServiceReasonCode
        RSRWin_Text_Helpdesk_AuthenticationCode
        RSRWin_Text_Helpdesk_InputUnlockCode
        RSRWin_Text_Helpdesk_BadUnlockCode
        RSRWin_Text_Helpdesk_Validate
        RSRWin_Text_CancelButtonTitle

        ' ******************************************************************************************
        ' Online registration
        ' ******************************************************************************************
        RSRWin_Text_RegSite_ConnectionProblem
        RSRWin_Text_RegSite_AuthenticationProblem
        RSRWin_Text_RegSite_GatewayProblem
        RSRWin_Text_RegSite_CallRSA
        RSRWin_Text_RegSite_CallHelpLine
        RSRWin_Text_RegSite_ServerProvidedInfo
        RSRWin_Text_RegSite_RetryLater
        RSRWin_Text_RegSite_BadKey
        RSRWin_Text_NUMBER
    End Enum

#End Region

End Module


''' <summary>
''' Class containing the texts for all messages. Each message is identified by an ID,
''' equals to its id in the enum RSRWin_textCode (see CLIP_00.cH and textCodes.RSRWin_textCode).
''' These strings can be Translated.
'''
''' The translation files are stored in the Texts folder (Data/Appli/Location/RsrWin/Texts once installed).
''' Files are xx.xml (xx is the code describing language (es FR for French)
''' Format in files is a bit dumb: &lt;Text ID="RSRWin_Text__LNG_START" Translation="0" /&gt;
''' The name entry is useless, and translation is limited... just want to keep compatibility  
''' with CLM for future.
'''  
''' </summary>
Class CTextBase
    ''' <summary>
    ''' Dictionary containing the default text for each code. This default text is used as a bookmark to identify the string to translate.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_defTextsDic As New System.Collections.Generic.Dictionary(Of textCodes.RSRWin_textCode, String)
    ''' <summary>
    ''' Dictionary containing the displayed text for each code. The value depends on the selected language. 
    ''' </summary>
    ''' <remarks></remarks>
    Private m_curTextsDic As New System.Collections.Generic.Dictionary(Of textCodes.RSRWin_textCode, String)

    ''' <summary>
    ''' Mapping from the text ID to its code.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_defTextsIDDic As New System.Collections.Generic.Dictionary(Of String, textCodes.RSRWin_textCode)

    ''' <summary>
    ''' Dictionary for mapping TextID and associated language (trigram, name in language)
    ''' </summary>
    ''' <remarks></remarks>
    Private m_LanguageCodeDic As New System.Collections.Generic.Dictionary(Of textCodes.RSRWin_textCode, CTextBase.LanguageInfo)
    ''' <summary>
    ''' Keys are trigrams exactly as passed to addLanguageInfo. The registry value and the
    ''' translation file name must match them character for character.
    ''' </summary>
    Private m_LanguageTrigramDic As New System.Collections.Generic.Dictionary(Of String, CTextBase.LanguageInfo)
    Private m_curLanguage As CTextBase.LanguageInfo

    Private m_LanguageCode As String

    ''' <summary>
    ''' Path to the folder containing the translations of the Texts.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_textsFolderPath As String

    ''' <summary>
    ''' Containers for node in the resource files.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const s_TextsTag As String = "texts" '#CONST:IMP#
    Private Const s_TextTag As String = "Text" '#CONST:IMP#
    Private Const s_IDTag As String = "ID" '#CONST:IMP#
    Private Const s_DefTextTag As String = "DefText" '#CONST:IMP#
    Private Const s_TranslationTag As String = "Translation" '#CONST:IMP#

    ''' <summary>
    ''' Language code in which the current string must be express. This is the user's choice.
    ''' Values:
    ''' FR or fra
    ''' EN or eng
    ''' DE or ger
    ''' It or ita
    ''' ES or spa
    ''' PT or por
    ''' ??? for any other language. 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property languageCode() As String '#MBR_INFO#
        Get
            Return m_LanguageCode
        End Get
        Set(ByVal value As String)
            m_LanguageCode = value
        End Set
    End Property

    ''' <summary>
    ''' Return the string to use for a given message.
    ''' </summary>
    ''' <param name="code"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function getText(ByVal code As textCodes.RSRWin_textCode) As String '#MTH_INFO# String getText(RSRWin_textCode code)
        ' Holds only codes found in the current language's file.
        If (m_curTextsDic.ContainsKey(code)) Then
            Return m_curTextsDic.Item(code)
        Else
            ' No need to report an error here, all properly localized
            Return getDefaultText(code)
        End If
    End Function

    ''' <summary>
    ''' Return the default text, ie the text to use as a bookmark in the production code,
    ''' Add a string identifying current language so we can be sure the translations are up-to-date
    ''' </summary>
    ''' <param name="code"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function getDefaultText(ByVal code As textCodes.RSRWin_textCode) As String '#MTH_INFO# String getDefaultText(RSRWin_textCode code)
        Dim result As String '#MVR_INFO#
        ' Example: Main_Close with no translation and French selected gives "!Fermer![FR]". Item
        ' throws KeyNotFoundException for a code that never had addDefText.
        result = "!" & m_defTextsDic.Item(code) & "!"
        ' m_curLanguage stays Nothing until setCurrentLanguage succeeds, so texts built during
        ' construction carry no suffix.
        If Not m_curLanguage Is Nothing Then
            result = result & "[" & m_curLanguage.m_trigram & "]"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Initialize the CTextBase instance.
    ''' The language is not set.
    ''' 
    ''' Upon instanciation, an xml file is generated in the folder containing
    ''' the translations. It can be used to double check all texts are correctly
    ''' translated before a new code delivery.
    ''' </summary>
    ''' <param name="textsFolderPath">path to the folder containing the translation files.</param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal textsFolderPath As String) '#MTH_INFO# void New(String textsFolderPath)
        ' Stored before anything else because dumpTextsList, at the end of the constructor, writes
        ' into this folder.
        m_textsFolderPath = textsFolderPath

        ' initialize each language text
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_AL, "AL")
        ' Trigrams and codes must each be unique. A repeat makes a dictionary Add throw and aborts
        ' construction.
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_BR, "BR")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_CO, "CO")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_CN, "CN")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_CNT, "CNT")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_CR, "CR")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_CZ, "CZ")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_DK, "DK")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_EL, "EL")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_FI, "FI")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_FR, "FR")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_GB, "GB")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_HG, "HG")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_IT, "IT")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_JP, "JP")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_NG, "NG")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_NL, "NL")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_PL, "PL")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_PO, "PO")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_RO, "RO")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_RU, "RU")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_SD, "SD")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_SL, "SL")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_SP, "SP")
        addLanguageInfo(textCodes.RSRWin_textCode.RSRWin_Text__LNG_TR, "TR")

        ' Initialize each text
        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_NoInit, "RSRWin_Text_Corrupt_NoInit", "Corruption interne 1: veuillez contacter le support RENTADEX") '#FR#

        ' The ID string is the key matched against the ID attribute in translation files. Keep it
        ' identical to the enum member name and unique, since Add throws on duplicates.
        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_WrongAssign, "RSRWin_Text_Corrupt_WrongAssign", "Corruption interne 2: veuillez contacter le support RENTADEX") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_WrongConvert, "RSRWin_Text_Corrupt_WrongConvert", "Corruption interne 3: veuillez contacter le support RENTADEX") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_ClipInstallRegistry, "RSRWin_Text_Corrupt_ClipInstallRegistry", "Corruption interne 4: veuillez contacter le support RENTADEX") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_Checksum, "RSRWin_Text_Corrupt_Checksum", "Corruption interne 5: veuillez contacter le support RENTADEX") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_XML, "RSRWin_Text_Corrupt_XML", "Corruption interne 6: veuillez contacter le support RENTADEX") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_XML2, "RSRWin_Text_Corrupt_XML2", "Corruption interne 7: veuillez contacter le support RENTADEX") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_MaxLaunch, "RSRWin_Text_Corrupt_MaxLaunch", "Corruption interne 8: veuillez contacter le support RENTADEX") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_CorruptSerialNumberUnreadable, "RSRWin_Text_CorruptSerialNumberUnreadable", "Corruption interne 9: veuillez contacter le support RENTADEX") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_ImmediateStop, "RSRWin_Text_ImmediateStop", "Erreur critique: exécution impossible") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_CreateDate, "RSRWin_Text_Corrupt_CreateDate", "Date système corrompue 1: veuillez régler la date de votre ordinateur") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_SavedDate, "RSRWin_Text_Corrupt_SavedDate", "Date système corrompue 2: veuillez régler la date de votre ordinateur") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_SaveFailed, "RSRWin_Text_Corrupt_SaveFailed", "Echec de sauvegarde: veuillez contacter le support RENTADEX") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_ServerDate, "RSRWin_Text_Corrupt_ServerDate", "Date système corrompue 3: veuillez régler la date de votre ordinateur") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_Serial, "RSRWin_Text_Corrupt_Serial", "BIOS corrompu 1: veuillez contacter le support RENTADEX") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_Manuf, "RSRWin_Text_Corrupt_Manuf", "BIOS corrompu 2: veuillez contacter le support RENTADEX") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Caption, "RSRWin_Text_Main_Caption", "Enregistrement CLIP") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Main_RegistrationRequired, "RSRWin_Text_Main_RegistrationRequired", "Vous devez enregistrer votre CLIP") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Main_DaysRemaining, "RSRWin_Text_Main_DaysRemaining", "Nombre de jours avant blocage de votre CLIP") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Main_RegisterLater, "RSRWin_Text_Main_RegisterLater", "Plus tard") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Main_CloseCLIP, "RSRWin_Text_Main_CloseCLIP", "Fermer CLIP") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Close, "RSRWin_Text_Main_Close", "Fermer") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Main_RegisterNow, "RSRWin_Text_Main_RegisterNow", "M'enregistrer maintenant") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Success, "RSRWin_Text_Main_Success", "Enregistrement effectué avec succés, prochain enregistrement prévu le:") '#FR# 

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Main_TokenRequest, "RSRWin_Text_Main_TokenRequest", "Faites vous partie du réseau Jalberex?") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Accept_License, "RSRWin_Text_Main_Accept_License", "Accept") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Print_License, "RSRWin_Text_Main_Print_License", "Print") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Refuse_License, "RSRWin_Text_Main_Refuse_License", "Refuse") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Main_LicenseAgreement, "RSRWin_Text_Main_LicenseAgreement", "Je comprends et j’accepte le contrat ci-dessus:") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Main_ProcessingApplication, "RSRWin_Text_Main_ProcessingApplication", "Veuillez patienter, traitement en cours...") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Token_InsertToken, "RSRWin_Text_Token_InsertToken", "Connectez vous à internet et insérez votre token Jalberex maintenant") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Token_NoToken, "RSRWin_Text_Token_NoToken", "Je n'ai pas de token Jalberex") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_CallHelpDesk_PhoneRegistration, "RSRWin_Text_Helpdesk_CallHelpDesk_PhoneRegistration", "Vous devez vous enregistrer par téléphone.") '#FR# 

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_ProvideLastDVDLetter, "RSRWin_Text_Helpdesk_ProvideLastDVDLetter", "Veuillez vous munir de l'enveloppe d'envoi du dernier DVD CLIP et appeler la HelpLine.") '#FR# 

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_ProvideInvoice, "RSRWin_Text_Helpdesk_ProvideInvoice", "Veuillez vous munir de l'enveloppe d'envoi du dernier DVD CLIP et de votre facture RENTADEX et appeler la HelpLine.") '#FR# 

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_SerialNumber, "RSRWin_Text_Helpdesk_SerialNumber", "Numéro de série de votre CLIP") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_ServiceReasonCode, "RSRWin_Text_Helpdesk_ServiceReasonCode", "Motif de l'appel") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_AuthenticationCode, "RSRWin_Text_Helpdesk_AuthenticationCode", "Code de sécurité") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_BadUnlockCode, "RSRWin_Text_Helpdesk_BadUnlockCode", "Code incorrect, vérifiez votre saisie") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_InputUnlockCode, "RSRWin_Text_Helpdesk_InputUnlockCode", "Veuillez saisir ici le code de déverouillage fourni par la HelpLine RENTADEX") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_Validate, "RSRWin_Text_Helpdesk_Validate", "Valider") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_CancelButtonTitle, "RSRWin_Text_CancelButtonTitle", "Annuler") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_ConnectionProblem, "RSRWin_Text_RegSite_ConnectionProblem", "Problème de connexion avec le serveur. Réessayez ultérieurement") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_AuthenticationProblem, "RSRWin_Text_RegSite_AuthenticationProblem", "Erreur authentification RNFI, essayer de nouveau") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_GatewayProblem, "RSRWin_Text_RegSite_GatewayProblem", "Problème d'accés à Internet. Vérifiez votre configuration réseau.") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_CallRSA, "RSRWin_Text_RegSite_CallRSA", "Le serveur ne peut traiter votre demande, contactez votre administrateur Jalberex.Net") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_CallHelpLine, "RSRWin_Text_RegSite_CallHelpLine", "Le serveur ne peut traiter votre demande, elle doit être gérée par la helpline") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_ServerProvidedInfo, "RSRWin_Text_RegSite_ServerProvidedInfo", "Information fournie par le serveur:") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_RetryLater, "RSRWin_Text_RegSite_RetryLater", "Le serveur n'est pas en mesure de traiter votre demande. Veuillez réessayer plus tard.") '#FR#

        addDefText(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_BadKey, "RSRWin_Text_RegSite_BadKey", "La réponse du serveur est incorrecte. Veuillez réessayer plus tard. Si cette erreur persiste, contactez la helpline") '#FR#

        ' Save overwrites defTexts.xml on every construction. If it throws, the exception leaves
        ' the constructor, s_textBase stays Nothing, and the next module call tries the whole
        ' initialisation again.
        dumpTextsList()
    End Sub

    ''' <summary>
    ''' Generate a text file containing the message to translate.
    ''' Allow translating users to know the exact texts they have to translate in the GUI files.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub dumpTextsList() '#MTH_INFO# void dumpTextsList
        Dim textsXMLDoc As New System.Xml.XmlDocument
        Dim textNode As System.Xml.XmlElement
        Dim IDDef As String
        Dim codeDef As textCodes.RSRWin_textCode

        textsXMLDoc.AppendChild(textsXMLDoc.CreateElement(s_TextsTag))

        ' Only texts that have an ID are written. Language names are absent from the dump.
        For Each IDDef In m_defTextsIDDic.Keys
            codeDef = m_defTextsIDDic.Item(IDDef)
            textNode = textsXMLDoc.CreateElement(s_TextTag)
            textNode.SetAttribute(s_IDTag, IDDef)
            textNode.SetAttribute(s_DefTextTag, m_defTextsDic.Item(codeDef))
            textNode.SetAttribute(s_TranslationTag, Nothing)
            textsXMLDoc.DocumentElement.AppendChild(textNode)
        Next
        ' The fixed name defTexts.xml sits next to the translation files, for example FR.xml.
        textsXMLDoc.Save(m_textsFolderPath & "\defTexts.xml")
    End Sub

    ''' <summary>
    ''' Add a Default Text to the list.
    ''' _defTextsDic[code] is filled with @text
    ''' _defTextsIDDic[ID ] is filled with @code
    ''' </summary>
    ''' <param name="code">RsrWin code</param>
    ''' <param name="ID"> short ID. Set to Nothing so the text is left out when dumping the list.</param>
    ''' <param name="text">French default label</param>
    ''' <remarks></remarks>
    Private Sub addDefText(ByVal code As textCodes.RSRWin_textCode, ByVal ID As String, ByVal text As String) '#MTH_INFO# void addDefText(RSRWin_textCode code, String ID, String text)
        m_defTextsDic.Add(code, text)
        ' Language entries pass Nothing here, so they get a default text but no ID. They never
        ' appear in defTexts.xml and no translation file can replace them.
        If Nothing <> ID Then
            m_defTextsIDDic.Add(ID, code)
        End If
    End Sub

    ''' <summary>
    ''' Alter the current language of the textBase
    ''' </summary>
    ''' <param name="lgnTrigram">the language code (trigram) of the desired language</param>
    ''' <returns>True if success, false if the language code is invalid (ie not a valid language code)</returns>
    ''' <remarks></remarks>
    Friend Function setCurrentLanguage(ByVal lgnTrigram As String) As Boolean '#MTH_INFO# Boolean setCurrentLanguage(String lgnTrigram)
        ' The trigram lookup uses the dictionary's default comparer, so it is case-sensitive: "fr"
        ' is rejected while "FR" is accepted. An unknown trigram returns False and leaves both the
        ' texts and the current language unchanged.
        If m_LanguageTrigramDic.ContainsKey(lgnTrigram) Then
            ' Cleared first so texts from the previous language cannot survive. When the new file
            ' is missing, every text falls back to its default.
            m_curTextsDic.Clear()
            Dim textFilePath As String
            textFilePath = m_textsFolderPath & "\" & lgnTrigram & ".xml"
            ' The file name is the trigram itself, for example "FR" gives "<folder>\FR.xml".
            If fileExists(textFilePath) Then
                loadTexts(textFilePath)
            Else
                untranslatedMsgBoxWithLog("file for language '" & lgnTrigram & "' not found (expected path '" & textFilePath & "')", Nothing, MsgBoxStyle.Exclamation)
            End If
            ' The language is recorded even when its file was missing or failed to load.
            ' Untranslated texts then show the trigram suffix, for example "!Fermer![FR]".
            m_curLanguage = m_LanguageTrigramDic.Item(lgnTrigram)
            ' True only means the trigram is known. It does not mean a translation file was found
            ' or loaded.
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Load Texts from translation file 
    ''' Beware: a corrupted file (even the first char is an unexpected BOM sequence) crashes the 
    ''' load quietly, and any text you will get will be the default one...
    ''' </summary>
    ''' <param name="path">Full path of the translation file</param>
    ''' <remarks></remarks>
    Private Sub loadTexts(ByVal path As String) '#MTH_INFO# void loadTexts(String path)
        Dim translationDoc As New System.Xml.XmlDocument
        Dim textNodes As System.Xml.XmlNodeList
        Dim entryNode As System.Xml.XmlNode
        Dim IDDef As String
        Dim textValue As String
        Try
            ' Load and parse file
            translationDoc.Load(path)

            ' Now load each text
            textNodes = translationDoc.SelectNodes("texts/Text")

            For Each entryNode In textNodes
                ' Find associated code
                IDDef = entryNode.SelectSingleNode("@ID").Value
                ' IDs unknown to this build are skipped silently, so a newer file still loads.
                If m_defTextsIDDic.ContainsKey(IDDef) Then
                    textValue = entryNode.SelectSingleNode("@Translation").Value
                    ' A duplicate ID in the file makes Add throw, which stops loading at that
                    ' entry. Earlier entries remain in effect.
                    m_curTextsDic.Add(m_defTextsIDDic.Item(IDDef), textValue)
                End If
            Next
        Catch ex As Exception
            ' After a failure the dictionary keeps whatever was added before it. Texts not yet
            ' reached fall back to their defaults.
            logException(ex, "CTextBase::loadTexts from '{0}'", path)
            untranslatedMsgBoxWithLog("file for language '" & path & "' cannot be used for translation)", Nothing, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Register a language: its default text and its info (trigram, localized name).
    ''' </summary>
    ''' <param name="code">text code of the language</param>
    ''' <param name="trigram">language code</param>
    ''' <remarks></remarks>
    Private Sub addLanguageInfo(ByVal code As textCodes.RSRWin_textCode, ByVal trigram As String) '#MTH_INFO# void addLanguageInfo(RSRWin_textCode code, String trigram)
        ' add the def text
        addDefText(code, Nothing, "ma langue est " & trigram)
        Dim langInfo As New LanguageInfo
        With langInfo
            .m_trigram = trigram
            ' The text dictionary is still empty while the constructor runs, so m_stringDesc is
            ' always the marked default such as "!ma langue est FR!", with no language suffix. It
            ' is not refreshed when the language later changes.
            .m_stringDesc = getText(code)
        End With

        ' Both dictionaries share one LanguageInfo object, so lookup by code and lookup by trigram
        ' return the same instance.
        m_LanguageCodeDic.Add(code, langInfo)
        m_LanguageTrigramDic.Add(trigram, langInfo)
    End Sub

    ''' <summary>
    ''' Return the language description for a given language code. 
    ''' </summary>
    ''' <param name="code">language code</param>
    ''' <returns>the language info (ie content the TrigramCode and the LocalizedName </returns>
    ''' <remarks></remarks>
    Friend Function getLanguageInfo(ByVal code As textCodes.RSRWin_textCode) As LanguageInfo '#MTH_INFO# CTextBase.LanguageInfo getLanguageInfo(RSRWin_textCode code)
        ' Only codes registered through addLanguageInfo are present.
        Return m_LanguageCodeDic.Item(code)
    End Function

    ''' <summary>
    ''' Language info: trigram + localized name
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class LanguageInfo '#CLS_INFO# CTextBase__LanguageInfo
        ''' <summary>
        ''' Localized name
        ''' </summary>
        ''' <remarks></remarks>
        Friend m_stringDesc As String

        ''' <summary>
        ''' Language code
        ''' </summary>
        ''' <remarks></remarks>
        Friend m_trigram As String

        ' just keep a trace in the logs...
        Public Overrides Function ToString() As String
            ' Returns the marked default name, for example "!ma langue est FR!", which is what
            ' appears in the logs.
            Return m_stringDesc
        End Function
    End Class
End Class

Module dateManagement '#MOD_INFO# [RSR] dateManagement
    ''' <summary>
    ''' Constant used to store the date in the text of the popup. Format is dd-mm-yyyy, ie 25-02-2008 for 25th of february 2008.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const s_dateStringFormat As String = "dd-MM-yyyy" '#CONST:IMP#

    ''' <summary>
    ''' Constant used to output the date in the log. Format is ddmmyy, ie 250208 for 25th of february 2008.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const s_dateCodeFormat As String = "ddMMyy" '#CONST:IMP#

    ''' <summary>
    ''' Current date (whatever the language used by the OS).
    ''' </summary>
    ''' <remarks></remarks>
    Friend s_todayInvariant As DateTime

    ''' <summary>
    ''' Culture used to specify the format of the date. Invariant so that the date is sent every time in the same format, whatever the language of the OS.
    ''' </summary>
    ''' <remarks></remarks>
    Friend s_culture As System.Globalization.CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>
    ''' Return the date as read in INFO PC formatted by the string s_dateStringFormat (ie dd-mm-yyyy).
    ''' </summary>
    ''' <param name="d"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function getDateString(ByVal d As DateTime) As String '#MTH_INFO# String getDateString(DateTime d)
        ' Example: 25 February 2008 gives "25-02-2008". The invariant culture keeps the Gregorian
        ' calendar and Latin digits whatever the system language.
        Return d.ToString(s_dateStringFormat, s_culture)
    End Function

    ''' <summary>
    ''' Parse the string s to extract information and set it in d. Assume dd-mm-yyyy order. Remove leading and trailing spaces.
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="d"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function parseDateString(ByVal s As String, ByRef d As DateTime) As Boolean '#MTH_INFO# Boolean parseDateString(String s, ref DateTime d)
        ' A Nothing argument throws on Trim. On failure d is set to DateTime.MinValue and False is
        ' returned.
        Return DateTime.TryParseExact(s.Trim, s_dateStringFormat, s_culture, DateTimeStyles.None, d)
    End Function

    ''' <summary>
    ''' Return the date as read in INFO PC formatted by the string s_dateCodeFormat (ie ddmmyy).
    ''' </summary>
    ''' <param name="d"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function getDateCode(ByVal d As DateTime) As String '#MTH_INFO# String getDateCode(DateTime d)
        ' Example: 25 February 2008 gives "250208". The year keeps only two digits, so the century
        ' is lost.
        Return d.ToString(s_dateCodeFormat, s_culture)
    End Function

    ''' <summary>
    ''' Parse the string s to extract information and set it in d. Assume ddmmyy order. Remove leading and trailing spaces.
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="d"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function parseDateCode(ByVal s As String, ByRef d As DateTime) As Boolean '#MTH_INFO# Boolean parseDateCode(String s, ref DateTime d)
        ' Two-digit years are placed with the invariant calendar's window, which ends at 2029:
        ' "311229" parses to 2029 and "010130" to 1930.
        Dim result As Boolean = DateTime.TryParseExact(s.Trim, s_dateCodeFormat, s_culture, DateTimeStyles.None, d)
        If result Then
            ' The original untrimmed string is logged, so surrounding spaces stay visible in the
            ' log.
            logInfo("parsing '{0}' as date OK", s)
        Else
            logWarning("parsing '{0}' as date FAIL", s)
        End If
        Return result
    End Function
End Module
