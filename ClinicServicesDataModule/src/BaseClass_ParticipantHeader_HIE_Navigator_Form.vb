' Adds an HIE import button to a participant-header navigator form and leaves the service call and
' the result display to derived forms. The button is shown only when the current participant has
' permission to import from HIE. That check runs on load and again whenever the current
' participant changes. The button is enabled only after an Add new click and is disabled again by
' edit, move next, move previous and every completed import. On click, the derived form returns a
' code and a JSON text; the JSON is parsed, its ErrorCode is checked, and the code decides which
' record arrays become DataTables for the matching popup overload.
Imports Newtonsoft.Json.Linq

Imports TALMEBEX.Infrastructure.Layout
Imports TALMEBEX.Infrastructure.Interface.WICExtensions

''' <summary>
''' Base implementation to support HIE Data importing
''' </summary>
Public MustInherit Class BaseClass_ParticipantHeader_HIE_Navigator_Form
    Inherits BaseClass_ParticipantHeader_Navigator_Form

    ''' <summary>
    ''' Item1 selects which arrays the click handler reads: 1 or 2 read three record arrays, 5 or 6
    ''' read immunization, and 8 reads pregnancy. Any other code shows nothing after a successful
    ''' parse. Item2 must be JSON object text; null or whitespace is reported as a failure.
    ''' </summary>
    Protected MustOverride Function InvokeHIEService() As Tuple(Of Byte, String)
    ''' <summary>
    ''' Receives the birth, current and bloodwork tables in that order; any one may be Nothing, but
    ''' never all three.
    ''' </summary>
    Protected MustOverride Sub InvokeHIEDisplayPopup(data As Tuple(Of DataTable, DataTable, DataTable))
    ''' <summary>
    ''' Single-table overload used for the pregnancy and immunization codes.
    ''' </summary>
    Protected MustOverride Sub InvokeHIEDisplayPopup(data As DataTable)

    Protected Sub New()
        MyBase.New()

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' When no participant is selected, the button is hidden; the result is typed Object and
        ' converted with CBool below.
        Dim hasPermission As Object = (If(Me.CurrentParticipant IsNot Nothing, CurrentParticipant.HasPermissionToImportFromHIE, False))
        btnImport.Visible = CBool(hasPermission)
        ' A visible button still starts disabled, because only OnAddNewItemClick enables it.
        btnImport.Enabled = False

        ' BringToFront keeps a visible button above overlapping controls, and SendToBack moves a
        ' hidden one out of the way.
        If CBool(hasPermission) Then
            btnImport.BringToFront()
        Else
            btnImport.SendToBack()
        End If
    End Sub

    Protected Overrides Sub OnAddNewItemClick()
        MyBase.OnAddNewItemClick()
        ' Import is enabled only while a new item is being added, and only if the permission check
        ' made the button visible.
        If btnImport.Visible = True Then
            btnImport.Enabled = True
            btnImport.BringToFront()
        End If
    End Sub
    Protected Overrides Sub OnEditItemClick()
        MyBase.OnEditItemClick()
        ' Editing, moving to another item and finishing an import all disable the button, so
        ' import is available only right after Add new.
        If btnImport.Visible = True Then
            btnImport.Enabled = False
            btnImport.BringToFront()
        End If
    End Sub

    Protected Overrides Function DeleteItem() As Boolean
        Return MyBase.DeleteItem()
    End Function

    Protected Overrides Sub OnMoveNextItemClick()
        MyBase.OnMoveNextItemClick()
        If btnImport.Visible = True Then
            btnImport.Enabled = False
            btnImport.BringToFront()
        End If
    End Sub

    Protected Overrides Sub OnMovePreviousItemClick()
        MyBase.OnMovePreviousItemClick()
        If btnImport.Visible = True Then
            btnImport.Enabled = False
            btnImport.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Lets a derived form hide the button whatever the permission says; passing False changes
    ''' nothing. A later participant change runs the permission check again and can show the button
    ''' once more.
    ''' </summary>
    Protected Sub OverrideHIETask(override As Boolean)

        If override Then
            btnImport.Visible = False
            btnImport.SendToBack()
        End If
    End Sub

    Protected Overrides Sub ParticipantHeaderCurrentChanged()
        MyBase.ParticipantHeaderCurrentChanged()

        ' Repeats the OnLoad check, so the button follows the newly current participant.
        Dim hasPermission As Object = (If(CurrentParticipant IsNot Nothing, CurrentParticipant.HasPermissionToImportFromHIE, False))
        btnImport.Visible = CBool(hasPermission)
        btnImport.Enabled = False

        If CBool(hasPermission) Then
            btnImport.BringToFront()
        Else
            btnImport.SendToBack()
        End If
    End Sub

    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click

        Dim HIEData = InvokeHIEService()
        Dim checkString = HIEData.Item2

        If Not String.IsNullOrWhiteSpace(checkString) Then
            'Deserialized JobjectReferenceData
            Dim jsonReferencedataList = JObject.Parse(checkString)

            ' The ?. operator gives Nothing when a key is missing, so a missing ErrorCode leaves
            ' errorCode without a value.
            Dim errorCode As Integer? = jsonReferencedataList.GetValue("ErrorCode")?.Value(Of Integer)()
            Dim message As String = jsonReferencedataList.GetValue("Message")?.Value(Of String)()

            ' Any nonzero code counts as true and shows Message. For example, ErrorCode 0 falls
            ' through to record handling, while ErrorCode 3 shows the error.
            If errorCode.HasValue AndAlso errorCode.Value Then
                MessageBox.Show(message, "HIE Data", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' Select Case True runs the first Case whose condition is true.
                Select Case True
                    Case HIEData.Item1 = 1, HIEData.Item1 = 2
                        Dim infantsBirthAnthro As DataTable = Nothing
                        Dim adultsCurrentAnthro As DataTable = Nothing
                        Dim adultsBloodWorkAnthro As DataTable = Nothing

                        ' An empty array has HasValues False, so its table stays Nothing.
                        ' DirectCast throws if the property is not a JSON array.
                        If jsonReferencedataList("BirthAnthroRecords").HasValues Then
                            Dim referencedataArray As JArray = DirectCast(jsonReferencedataList("BirthAnthroRecords"), JArray)
                            If referencedataArray IsNot Nothing Then
                                infantsBirthAnthro = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DataTable)(referencedataArray.ToString())
                            End If
                        End If
                        If jsonReferencedataList("CurrentAnthroRecords").HasValues Then
                            Dim referencedataArray As JArray = DirectCast(jsonReferencedataList("CurrentAnthroRecords"), JArray)
                            If referencedataArray IsNot Nothing Then
                                adultsCurrentAnthro = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DataTable)(referencedataArray.ToString())
                            End If
                        End If
                        If jsonReferencedataList("BloodWorkRecords").HasValues Then
                            Dim referencedataArray As JArray = DirectCast(jsonReferencedataList("BloodWorkRecords"), JArray)
                            If referencedataArray IsNot Nothing Then
                                adultsBloodWorkAnthro = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DataTable)(referencedataArray.ToString())
                            End If
                        End If

                        ' The popup opens if at least one array had elements. For example, if only
                        ' BloodWorkRecords is non-empty, the tuple is (Nothing, Nothing, table).
                        If infantsBirthAnthro Is Nothing AndAlso adultsCurrentAnthro Is Nothing AndAlso adultsBloodWorkAnthro Is Nothing Then
                            MessageBox.Show("There is no Antho or Bloodwork record availble from HIE provider", "HIE Data")
                        Else

                            Dim data = New Tuple(Of DataTable, DataTable, DataTable)(infantsBirthAnthro, adultsCurrentAnthro, adultsBloodWorkAnthro)
                            InvokeHIEDisplayPopup(data)
                        End If

                    Case HIEData.Item1 = 8

                        Dim pregnancyData As DataTable = Nothing
                        ' Unlike the three-array case, the popup is called only when this one
                        ' array has elements.
                        If jsonReferencedataList("PregnancyRecords").HasValues Then
                            Dim referencedataArray As JArray = DirectCast(jsonReferencedataList("PregnancyRecords"), JArray)
                            If referencedataArray IsNot Nothing Then
                                pregnancyData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DataTable)(referencedataArray.ToString())
                            End If
                            InvokeHIEDisplayPopup(pregnancyData)
                        Else
                            MessageBox.Show("There is no Pregnancy record availble from HIE provider", "HIE Data")
                        End If

                    Case HIEData.Item1 = 5, HIEData.Item1 = 6

                        Dim immunizationData As DataTable = Nothing
                        If jsonReferencedataList("ImmunizationRecords").HasValues Then
                            Dim referencedataArray As JArray = DirectCast(jsonReferencedataList("ImmunizationRecords"), JArray)
                            If referencedataArray IsNot Nothing Then
                                immunizationData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DataTable)(referencedataArray.ToString())
                            End If
                            InvokeHIEDisplayPopup(immunizationData)
                        Else
                            MessageBox.Show("There is no Immunization record availble from HIE provider", "HIE Data")
                        End If

                End Select
            End If

        Else
            MessageBox.Show("Unable to get the HIE Data", "HIE Data", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        ' Runs after every outcome, errors included, so a second import needs another Add new
        ' click.
        If btnImport.Visible = True Then
            btnImport.Enabled = False
            btnImport.BringToFront()
        End If

    End Sub

End Class
