''' <summary>
''' Machine identity: WMI through the stand-ins, and the serial number wait dialog.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class MachineTests

    ''' <summary>
    ''' Each test rewrites the DMI files, so they are put back to the standard serial, maker and
    ''' model for the next test.
    ''' </summary>
    <TearDown>
    Public Sub putTheMachineBack()
        setMachine(s_serial)
    End Sub

    <Test>
    Public Sub WmiReadsTheMachineAndFailsWhenAValueIsMissing()
        Dim serial As String = Nothing, maker As String = Nothing, model As String = Nothing, os As String = Nothing
        setMachine("SN42", "Maker", "Model X")
        Assert.IsTrue(wmi_ser.WMI_Read_Infos(serial, maker, model, os))
        Assert.AreEqual({"SN42", "Maker", "Model X"}, {serial, maker, model})
        Assert.IsNotEmpty(os)

        ' This removes only product_serial, so the serial reads as Nothing and the call returns
        ' False.
        setMachine(Nothing)
        Assert.IsFalse(wmi_ser.WMI_Read_Infos(serial, maker, model, os))
    End Sub

    <Test>
    Public Sub TheWaitDialogHandsTheValuesReadLaterToTheRecord()
        Dim record As CRegistrationRecord = freshRecord()
        ' With no identity files, building the record shows the serial number wait dialog.
        setMachine(Nothing, Nothing, Nothing)
        Dim shown As String = Nothing
        ' The shown Is Nothing check makes this run once, although the timer calls it on every
        ' tick. Writing the serial while the dialog is open lets the record's later reading
        ' succeed.
        Using New Dialogs(Sub(form)
                              If TypeOf form Is frmSerialNumber And shown Is Nothing Then
                                  shown = CType(form, frmSerialNumber).lblSerialNumberReading.Text
                                  setMachine(s_serial)
                              End If
                          End Sub)
            record = newRecord(False)
        End Using
        Assert.AreEqual("Veuillez patienter, traitement en cours...", shown)
        Assert.IsFalse(record.isCorrupt)
        Assert.AreEqual(s_serial, record.serialNumber)

        setMachine(Nothing)
        ' With only the serial missing, cancelling the wait marks the new record corrupt for an
        ' unreadable serial.
        Using New Dialogs(Sub(form) CType(form, frmSerialNumber).btnCancel.PerformClick())
            Assert.AreEqual(RSRWin_Text_CorruptSerialNumberUnreadable, newRecord(False).corruptCode)
        End Using
    End Sub

    <Test>
    Public Sub ObsoleteModelsAreRecognised()
        ' checkObsolescence is private, so it is called by reflection on a new record for each
        ' model.
        Dim check As Reflection.MethodInfo = GetType(CRegistrationRecord).GetMethod("checkObsolescence", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each model In New Dictionary(Of String, Boolean) From {
                {"CF-18KHV", True}, {"Latitude D520", True}, {"Latitude E6400", False}, {"CF-19", False}}
            setMachine(s_serial, model:=model.Key)
            Assert.AreEqual(model.Value, check.Invoke(newRecord(False), Nothing), model.Key)
        Next
    End Sub

End Class
