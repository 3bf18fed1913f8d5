Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Shell

''' <summary>
''' Import From HIE on a form derived from the HIE navigator form, and the rules of its button.
''' </summary>
Public Class HIEHeaderFormTests

    ''' <summary>
    ''' A screen's form as other screens derive it: the HIE answer is the one the test sets; the popups keep their tables.
    ''' </summary>
    Public Class HIEImportForm
        Inherits BaseClass_ParticipantHeader_HIE_Navigator_Form

        ''' <summary>
        ''' InvokeHIEService hands back this tuple as it stands, so each Import call decides what
        ''' the next click of the import button reads. The tests pair the Byte with the kind of
        ''' records in the JSON text.
        ''' </summary>
        Public Answer As Tuple(Of Byte, String)
        ''' <summary>
        ''' Collects every table the base form would have displayed, in call order, so assertions
        ''' index it by the order of the Import calls. It is never cleared.
        ''' </summary>
        Public ReadOnly Popups As New List(Of Object)

        ''' <summary>
        ''' The base form's import path runs unchanged, but its answer comes from Answer rather than
        ''' from the service.
        ''' </summary>
        Protected Overrides Function InvokeHIEService() As Tuple(Of Byte, String)
            Return Answer
        End Function

        ''' <summary>
        ''' Receives the three tables of one anthro and bloodwork answer: Item1 holds the birth
        ''' records, Item2 the current ones and Item3 the bloodwork.
        ''' </summary>
        Protected Overrides Sub InvokeHIEDisplayPopup(data As Tuple(Of DataTable, DataTable, DataTable))
            Popups.Add(data)
        End Sub

        ''' <summary>
        ''' Receives a single table, which the tests use for the pregnancy and immunization answers.
        ''' </summary>
        Protected Overrides Sub InvokeHIEDisplayPopup(data As DataTable)
            Popups.Add(data)
        End Sub

        Public ReadOnly Property ImportButton As Button
            Get
                ' Find with True searches nested controls too; indexing the result throws if no
                ' control named btnImport exists.
                Return DirectCast(Controls.Find("btnImport", True)(0), Button)
            End Get
        End Property

        Public Sub ClickAdd()
            ' Add is enabled before the click because the import button is only enabled after Add,
            ' as ImportButtonIsShownOnlyWithHIEConsentAndEnabledOnlyAfterAdd shows.
            NavigatorControl.NavigatorAddIsEnabled = True
            NavigatorControl.btnAdd.PerformClick()
        End Sub

        Public Sub Import(kind As Byte, answer As String)
            ' The answer must be set before the click, because the click is what reads it.
            Me.Answer = Tuple.Create(kind, answer)
            ClickAdd()
            ' After a failed import the button ends up disabled, which is why every Import goes
            ' through Add again first.
            ImportButton.PerformClick()
        End Sub
    End Class

    ''' <summary>
    ''' Loads family 1001, lets Ana import from HIE and opens the derived form on her.
    ''' </summary>
    Private Shared Function OpenOnAnaWithHIEConsent() As HIEImportForm
        ' A new root work item for each form, so no test sees service state left by another test.
        Dim rootWorkItem As WorkItem = Program.CreateRootWorkItem()
        Dim service As IClinicServicesDataModuleService = rootWorkItem.Services.Get(Of IClinicServicesDataModuleService)(True)
        service.GetBenefitFamily(1001)
        ' Only member 100101 gets UseHIECd "YES", which makes the import button visible while that
        ' member is current. Moving to another member hides it.
        service.BenefitFamily.CurrentParticipants.First(Function(p) p.FamilyMember.FFMemberID = 100101).CurrentIdentity.UseHIECd = "YES"
        Dim form As HIEImportForm = rootWorkItem.Items.AddNew(Of HIEImportForm)()
        form.Show()
        ' DoEvents lets the form's load handlers run, so the navigator and the button reflect the
        ' current participant before any assertion.
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub ImportFromHIEHandsEachKindOfRecordToItsPopupAsDataTables()
        Using form As HIEImportForm = OpenOnAnaWithHIEConsent()
            ' Two birth records, an empty current list and one bloodwork record, checked table by
            ' table below.
            form.Import(1, "{""ErrorCode"":0,""BirthAnthroRecords"":[{""WeightLBS"":7.5,""HeightInches"":20.0},{""WeightLBS"":7.9,""HeightInches"":20.5}]," &
                           """CurrentAnthroRecords"":[],""BloodWorkRecords"":[{""Hemoglobin"":12.1}]}")
            form.Import(8, "{""PregnancyRecords"":[{""ExpectedDeliveryDt"":""2027-03-01""},{""ExpectedDeliveryDt"":""2025-05-11""}]}")
            form.Import(6, "{""ErrorCode"":0,""ImmunizationRecords"":[{""Vaccine"":""MMR""},{""Vaccine"":""DTaP""},{""Vaccine"":""IPV""}]}")

            ' One popup for each Import, in the same order as the calls.
            Assert.Equal(3, form.Popups.Count)
            Dim anthro = DirectCast(form.Popups(0), Tuple(Of DataTable, DataTable, DataTable))
            Assert.Equal({7.5, 7.9}, anthro.Item1.Rows.Cast(Of DataRow)().Select(Function(r) CDbl(r("WeightLBS"))))
            ' An empty CurrentAnthroRecords array reaches the popup as Nothing, not as an empty
            ' table.
            Assert.Null(anthro.Item2)
            Assert.Equal(12.1, CDbl(anthro.Item3.Rows(0)("Hemoglobin")))
            ' Rows keep the order of the answer rather than being sorted by date: 2027 comes
            ' before 2025.
            Assert.Equal({"2027-03-01", "2025-05-11"}, DirectCast(form.Popups(1), DataTable).Rows.Cast(Of DataRow)().Select(Function(r) CDate(r("ExpectedDeliveryDt")).ToString("yyyy-MM-dd")))
            Assert.Equal({"MMR", "DTaP", "IPV"}, DirectCast(form.Popups(2), DataTable).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Vaccine"))))
        End Using
    End Sub

    ''' <summary>
    ''' A nonzero ErrorCode shows the answer's Message even when records are present. An answer
    ''' without ErrorCode behaves like ErrorCode 0. Empty arrays give a message for each kind of
    ''' record, and a blank answer gives the generic message.
    ''' </summary>
    <Theory>
    <InlineData(8, "{""ErrorCode"":3,""Message"":""HIE provider is not available"",""PregnancyRecords"":[{""ExpectedBabyNr"":1}]}", "HIE provider is not available")>
    <InlineData(2, "{""BirthAnthroRecords"":[],""CurrentAnthroRecords"":[],""BloodWorkRecords"":[]}", "There is no Antho or Bloodwork record availble from HIE provider")>
    <InlineData(8, "{""ErrorCode"":0,""PregnancyRecords"":[]}", "There is no Pregnancy record availble from HIE provider")>
    <InlineData(5, "{""ImmunizationRecords"":[]}", "There is no Immunization record availble from HIE provider")>
    <InlineData(1, " ", "Unable to get the HIE Data")>
    Public Sub ImportWithAnErrorCodeNoRecordsOrNoAnswerShowsWhyAndOpensNoPopup(kind As Byte, answer As String, message As String)
        ' The answerer closes the modal box with OK so that PerformClick returns, and it keeps the
        ' box's caption and text for the asserts.
        Using form As HIEImportForm = OpenOnAnaWithHIEConsent(), box As New MessageBoxAnswerer(DialogResult.OK)
            form.Import(kind, answer)

            Assert.Equal("HIE Data", box.Caption)
            Assert.Equal(message, box.Text)
            Assert.Empty(form.Popups)
            Assert.False(form.ImportButton.Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' The button is visible for the consenting member but disabled until Add. Edit disables it
    ''' again. On a member without consent, Add does not enable it. Coming back shows it again,
    ''' still disabled.
    ''' </summary>
    <Fact>
    Public Sub ImportButtonIsShownOnlyWithHIEConsentAndEnabledOnlyAfterAdd()
        Using form As HIEImportForm = OpenOnAnaWithHIEConsent()
            Dim button As Button = form.ImportButton
            Assert.True(button.Visible)
            Assert.False(button.Enabled)
            form.ClickAdd()
            Assert.True(button.Enabled)
            form.NavigatorControl.NavigatorEditIsEnabled = True
            form.NavigatorControl.btnEdit.PerformClick()
            Assert.False(button.Enabled)

            form.ClickAdd()
            ' Add is clicked before Next, and the button test below checks that the next member's
            ' button stays hidden and disabled.
            form.NavigatorControl.btnNext.PerformClick()
            Assert.Equal("Diego Garcia", form.CurrentParticipant.FullNameFirstNameFirst)
            Assert.False(button.Visible)
            form.ClickAdd()
            Assert.False(button.Enabled)

            form.NavigatorControl.btnPrevious.PerformClick()
            Assert.True(button.Visible)
            Assert.False(button.Enabled)
        End Using
    End Sub

End Class
