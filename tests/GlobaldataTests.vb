Imports System.IO
Imports System.Net
Imports KawalCoronaAPI
Imports Newtonsoft.Json
Imports Xunit

' App.config points the check address at port 18081 and the data address at port 18082.
Public Class GlobaldataTests

    ''' <summary>
    ''' Each request re-reads this file, so the temp path must stay on disk while its server runs.
    ''' </summary>
    Private Shared Function Served(json As String) As String
        Dim path = IO.Path.GetTempFileName()
        File.WriteAllText(path, json)
        Return path
    End Function

    <Fact>
    Public Sub ReturnsEightColumnsAndARowPerElement()
        ' The three elements are one with a number id, one empty and one with an object id, and
        ' each is expected to give a row whose eight cells are all DBNull.
        Using check = Server.Start(18081, Served("[]")), data = Server.Start(18082, Served("[{""id"": 1}, {}, {""id"": {""x"": 2}}]"))
            Dim table = New kawalcorona().Globaldata()
            Assert.Equal(8, table.Columns.Count)
            Assert.Equal(3, table.Rows.Count)
            Assert.All(table.Rows.Cast(Of DataRow)(), Sub(row) Assert.All(row.ItemArray, Sub(cell) Assert.Equal(DBNull.Value, cell)))
        End Using
    End Sub

    <Fact>
    Public Sub FailuresOfTheDataRequestReachTheCaller()
        ' Only the check server runs here, so nothing is listening on 18082 when the data request
        ' is made.
        Using check = Server.Start(18081, Served("[]"))
            Assert.Throws(Of WebException)(Function() New kawalcorona().Globaldata())
            ' The served body is a single JSON object rather than an array, and the parse failure
            ' is expected to reach the caller as exactly a JsonReaderException.
            Using data = Server.Start(18082, Served("{""id"": 1}"))
                Assert.Throws(Of JsonReaderException)(Function() New kawalcorona().Globaldata())
            End Using
        End Using
    End Sub

End Class
