Imports SolbeLia.ObveVik
Imports Xunit
Imports <xmlns="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Public Class ClassificationManagerTests

    ' Classify a selection: the manager holds the profile's classifications by their ids.
    <Fact>
    Public Sub Parse_KeysEachClassificationOfTheProfileByItsId()
        Dim manager = ClassificationManager.Parse(<Profile><Classification Id="parts"/></Profile>)

        Assert.Equal("parts", manager.ClassificationList("parts").Id)
    End Sub

End Class
