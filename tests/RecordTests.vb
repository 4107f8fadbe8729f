Imports System.Xml

''' <summary>
''' The licence record: installation registry, check keys and storage (CRegistrationRecord).
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class RecordTests

    <Test>
    Public Sub FirstStartWritesTheRecordThatTheNextStartReads()
        ' freshRecord writes both the record file and the copy that recordStorage reads, starting
        ' with 5 grace days.
        Dim first As CRegistrationRecord = freshRecord()
        Assert.IsFalse(first.isCorrupt)
        Assert.AreEqual(5UI, first.graceDays)
        Assert.IsTrue(File.Exists(s_configFilePath))
        Assert.IsNotNull(recordStorage.fileRead())

        ' Reading the record back must give the same expiry and serial, so the first start
        ' persisted them.
        Dim second As CRegistrationRecord = newRecord(False)
        Assert.IsFalse(second.isCorrupt)
        Assert.AreEqual(first.graceExpiry, second.graceExpiry)
        Assert.AreEqual(s_serial, second.serialNumber)
    End Sub

    ''' <summary>
    ''' Sets the value of the record file's parameter name; with copyToo, in the second copy too.
    ''' </summary>
    Private Sub editRecord(ByVal name As String, ByVal value As String, ByVal copyToo As Boolean)
        Dim doc As New XmlDocument()
        doc.Load(s_configFilePath)
        ' Only the value attribute of the named Param element changes.
        CType(doc.SelectSingleNode("/rec/Param[@name='" & name & "']"), XmlElement).SetAttribute("value", value)
        doc.Save(s_configFilePath)
        ' Without copyToo only the file changes, so the file and its copy disagree. With copyToo
        ' both match, and the record's own checks must find the tampering.
        If copyToo Then recordStorage.fileSave(doc.OuterXml)
    End Sub

    <Test>
    Public Sub TamperedRecordsAreCorruptAndRepairedWithoutGrace()
        Dim future As String = getDateString(Today.AddDays(3))
        ' Each kind of tampering is paired with the corruption code it must produce. An expiry
        ' edited only in the file is caught as XML2, and the same edit in both places is caught as
        ' Checksum.
        Dim cases As New Dictionary(Of textCodes.RSRWin_textCode, Action) From {
            {RSRWin_Text_Corrupt_XML2, Sub() editRecord("expiry", future, False)},
            {RSRWin_Text_Corrupt_Checksum, Sub() editRecord("expiry", future, True)},
            {RSRWin_Text_Corrupt_CreateDate, Sub() editRecord("dateCreated", future, True)},
            {RSRWin_Text_Corrupt_SavedDate, Sub() editRecord("dateSaved", future, True)},
            {RSRWin_Text_Corrupt_Serial, Sub() setMachine("SN0009999")},
            {RSRWin_Text_Corrupt_Manuf, Sub() setMachine(s_serial, "Other Maker")}}
        For Each tamper In cases
            ' Each case starts from a fresh record, so tampering never builds up.
            freshRecord()
            tamper.Value.Invoke()
            Assert.AreEqual(tamper.Key, newRecord(False).corruptCode, tamper.Key.ToString())
        Next

        freshRecord()
        ' Deleting the Registration subkey is reported with the same XML2 code as a file-only
        ' edit.
        installKey().DeleteSubKeyTree("Registration")
        Assert.AreEqual(RSRWin_Text_Corrupt_XML2, newRecord(False).corruptCode, "copy missing")

        Using New Dialogs()
            ' With repair allowed, the record is rebuilt without corruption, but it gets zero
            ' grace days.
            Dim repaired As CRegistrationRecord = newRecord(True)
            Assert.IsFalse(repaired.isCorrupt)
            Assert.AreEqual(0UI, repaired.graceDays)
        End Using
    End Sub

    <Test>
    Public Sub WithoutTheInstallationValuesTheRecordIsCorrupt()
        Dim key As Microsoft.Win32.RegistryKey = installKey()
        Dim version As Object = key.GetValue("CLIPVersion")
        key.DeleteValue("CLIPVersion")
        Try
            Assert.AreEqual(RSRWin_Text_Corrupt_ClipInstallRegistry, newRecord(False).corruptCode)
        Finally
            ' Restored in Finally so later tests still find CLIPVersion.
            key.SetValue("CLIPVersion", version)
        End Try
    End Sub

    <Test>
    Public Sub HelpLineShuffleIsUndoneByUnshuffle()
        Dim code As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
        ' Shuffling with 6 changes the string, and unshuffling with the same 6 brings it back.
        Dim shuffled As String = checkManagement.shuffleString(code, 6)
        Assert.AreNotEqual(code, shuffled)
        Assert.AreEqual(code, checkManagement.unShuffleString(shuffled, 6))
    End Sub

    <Test>
    Public Sub LaunchCountStopsAtTheRegistryLimit()
        ' With maxNbLaunch 3, the first two checks pass and the third reports the limit as
        ' corruption code MaxLaunch, shown as "Corruption interne 8".
        installKey().SetValue("maxNbLaunch", 3)
        Try
            Dim record As CRegistrationRecord = freshRecord()
            Using boxes As New Dialogs()
                Assert.IsFalse(record.checkNbLaunchReached())
                Assert.IsFalse(record.checkNbLaunchReached())
                Assert.IsTrue(record.checkNbLaunchReached())
                Assert.AreEqual(RSRWin_Text_Corrupt_MaxLaunch, record.corruptCode)
                StringAssert.Contains("Corruption interne 8", boxes.allMessages)
            End Using
        Finally
            installKey().DeleteValue("maxNbLaunch")
        End Try
    End Sub

    <Test>
    Public Sub RunningIsAllowedOnlyDuringTheGracePeriod()
        Dim record As CRegistrationRecord = freshRecord()
        Assert.IsTrue(record.updateAllowedToRun)
        ' An expiry of today already forbids running, and a record read back afterwards agrees, so
        ' setting graceExpiry is saved.
        record.graceExpiry = s_todayInvariant
        Assert.IsFalse(record.updateAllowedToRun)
        Assert.IsFalse(newRecord(False).updateAllowedToRun)
    End Sub

End Class
