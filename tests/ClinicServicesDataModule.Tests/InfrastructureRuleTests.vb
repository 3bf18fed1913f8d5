Imports System.ComponentModel
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.GrowthDataController.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

''' <summary>
''' The rules of the business object base, ClientList and the code tables that the jobs rest on, on a loaded family.
''' </summary>
Public Class InfrastructureRuleTests

    <Fact>
    Public Sub ARecordReadFromTheServiceIsChangedOnlyWhileAValueDiffersFromTheOneRead()
        ' Member 100101 is read straight from the service, so it starts neither new nor changed.
        Dim member As cFamilyMember = LoadedFamily.Member(LoadedFamily.Load(1001), 100101)
        Dim firstName As String = member.FirstName
        Assert.False(member.isNew)
        Assert.False(member.isChanged)

        ' isChanged compares the current values with the ones read, not with a flag that was set
        ' once: putting the old first name back clears it.
        member.FirstName = "Anna"
        Assert.True(member.isChanged)
        member.FirstName = firstName
        Assert.False(member.isChanged)

        ' A cComment constructed in code counts as new, unlike records read through the service.
        Assert.True(New cComment(member.cParticipantList(0).ID).isNew)
    End Sub

    <Fact>
    Public Sub SortListPutsRecordsWithoutAValueFirstAndKeepsTheOrderOfEqualOnes()
        Dim anthros As ClientList(Of cAnthro) = LoadedFamily.Participant(LoadedFamily.Load(1001), 100103).cAnthroList
        ' Index 1 is used, so member 100103 needs at least two anthro records.
        anthros(1).CollectedDt = Nothing

        ' Ascending puts the record without a date first. The rest are compared with their own
        ' OrderBy, which checks that they are ascending.
        anthros.SortList("CollectedDt", ListSortDirection.Ascending)
        Assert.Null(anthros(0).CollectedDt)
        Assert.True(anthros.Skip(1).Select(Function(a) a.CollectedDt.Value).SequenceEqual(anthros.Skip(1).Select(Function(a) a.CollectedDt.Value).OrderBy(Function(d) d)))

        anthros.SortList("CollectedDt", ListSortDirection.Descending)
        ' Descending puts the record without a date last.
        Assert.Null(anthros.Last().CollectedDt)
    End Sub

    <Fact>
    Public Sub FindFirstInTheListMatchesPropertyNamesInAnyCaseAndGivesNothingWithoutAMatch()
        Dim participant As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1001), 100103)

        ' The keys "id" and "part_id" are lowercase but still match the ID and Part_ID properties,
        ' and every pair must match.
        Assert.Same(participant.cAnthroList(0), participant.cAnthroList.FindFirstInTheList(New Hashtable From {{"id", participant.cAnthroList(0).ID}, {"part_id", participant.ID}}))
        ' An ID that no record has gives Nothing rather than an exception.
        Assert.Null(participant.cAnthroList.FindFirstInTheList(New Hashtable From {{"ID", Guid.NewGuid()}}))
    End Sub

    <Fact>
    Public Sub FindClosestInTheListGivesTheExactRowOrTheRowsAroundTheValue()
        ' The female rows of chart type "A", wrapped in a ClientList so FindClosestInTheList can
        ' be called on them.
        Dim rows As ClientList(Of TALMEBEX.GrowthDataController.Interface.BusinessEntities.cGrowthData) =
            New ClientList(Of TALMEBEX.GrowthDataController.Interface.BusinessEntities.cGrowthData)(
                New GrowthDataService().GetGrowthData().Where(Function(g) g.ChartTypeCd = "A" AndAlso g.SexCd = "F"))
        Dim first As Decimal = rows.Min(Function(g) g.ChartVariableQt)
        Dim last As Decimal = rows.Max(Function(g) g.ChartVariableQt)
        Dim second As Decimal = rows.Where(Function(g) g.ChartVariableQt > first).Min(Function(g) g.ChartVariableQt)

        Assert.Equal({first}, rows.FindClosestInTheList("ChartVariableQt", first).Select(Function(g) g.ChartVariableQt))
        Dim nearFirst As Decimal = first + (second - first) / 4D
        Assert.Equal({first, second}, rows.FindClosestInTheList("ChartVariableQt", nearFirst).Select(Function(g) g.ChartVariableQt))
        Assert.Equal({second, first}, rows.FindClosestInTheList("ChartVariableQt", second - (second - first) / 4D).Select(Function(g) g.ChartVariableQt))
        ' A value beyond the largest one gives the last row twice.
        Assert.Equal({last, last}, rows.FindClosestInTheList("ChartVariableQt", last + 1D).Select(Function(g) g.ChartVariableQt))
    End Sub

    <Fact>
    Public Sub ACodeIsDescribedFromItsTableAndAnUnknownCodeHasNoDescription()
        Dim participant As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1001), 100103)
        Assert.Equal("Male", participant.Sex)

        ' "Q" is not in the sex code table, so Sex gives an empty string rather than Nothing.
        participant.SexCd = "Q"
        Assert.Equal(String.Empty, participant.Sex)
    End Sub

End Class
