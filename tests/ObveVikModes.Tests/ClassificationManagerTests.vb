Imports SolbeLia.ObveVik
Imports Xunit
Imports <xmlns="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Public Class ClassificationManagerTests

    ' Classify a selection: the manager holds the profile's classifications by their ids, with their names.
    <Fact>
    Public Sub Parse_KeysEachClassificationOfTheProfileByItsId()
        Dim manager = ClassificationManager.Parse(<Profile><Classification Id="parts" Name="Parts" Description="Bought"/></Profile>)

        Dim parts = manager.ClassificationList("parts")
        Assert.Equal("parts", parts.Id)
        Assert.Equal("Parts", parts.Name)
        Assert.Equal("Bought", parts.Description)
    End Sub

End Class
