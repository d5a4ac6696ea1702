''' <summary>
''' Closes the gateway once, after every test has run.
''' </summary>
<SetUpFixture>
Public Class Setup
    <OneTimeTearDown>
    Public Sub EndTheProgram()
        Gateway.Stop()
    End Sub
End Class
