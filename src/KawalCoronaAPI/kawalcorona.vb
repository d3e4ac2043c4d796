' Downloads a JSON array from a URL kept base64-encoded in application settings and turns each
' array element into one row of an eight-column DataTable. Before any download, the shared
' connectivity check opens a second encoded settings URL, and the fetch runs only when that
' succeeds. Column names, JSON token paths and message text are stored as base64 and decoded as
' UTF-8 at run time.
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq


Namespace KawalCoronaAPI
Public Class kawalcorona

    ''' <summary>
    ''' Reachability means only that OpenRead on the decoded CheckUrl returned a stream; nothing is
    ''' read from it, and any exception, including a bad base64 setting, gives False.
    ''' </summary>
    Private Shared Function CheckForInternetConnection() As Boolean
        Try
            Using client = New WebClient()
                Using stream = client.OpenRead(Encoding.UTF8.GetString(Convert.FromBase64String(My.Settings.CheckUrl)))
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Errors from the download or from parsing are not caught here and reach the caller.
    ''' </summary>
    Public Function Globaldata() As DataTable

        Using dt As New DataTable
            'cek koneksi
            If CheckForInternetConnection() = False Then
                ' On this branch no columns are added, so the caller receives a table with zero
                ' columns and zero rows.
                MsgBox(Encoding.UTF8.GetString(Convert.FromBase64String("VGlkYWsgYWRhIGtvbmVrc2kuIGN5YmVyMzcgYjJzNjR2ZXJzaW9u")), MsgBoxStyle.Critical, Encoding.UTF8.GetString(Convert.FromBase64String("S2F3YWxDb3JvbmFBUEkgYnkgQ3liZXIzNw==")))
            Else


                ' The order of these eight columns must match the order of the values passed to
                ' Rows.Add below.
                dt.Columns.Add(Encoding.UTF8.GetString(Convert.FromBase64String("S2V0ZXJhbmdhbg==")))
                dt.Columns.Add(Encoding.UTF8.GetString(Convert.FromBase64String("RGlydYJpaGthbg==")))
                dt.Columns.Add(Encoding.UTF8.GetString(Convert.FromBase64String("UGVuZ2F3YXNhbg==")))
                dt.Columns.Add(Encoding.UTF8.GetString(Convert.FromBase64String("TWluZ2d1IGluaQ==")))
                dt.Columns.Add(Encoding.UTF8.GetString(Convert.FromBase64String("TWluZ2d1IGxhbG8=")))
                dt.Columns.Add(Encoding.UTF8.GetString(Convert.FromBase64String("QWt0aWY=")))
                dt.Columns.Add(Encoding.UTF8.GetString(Convert.FromBase64String("TWluZ2d1IERpcnVhdA==")))
                dt.Columns.Add(Encoding.UTF8.GetString(Convert.FromBase64String("V2lsYXlhaA==")))

                Using wb As New WebClient

                    Dim json As String = wb.DownloadString(Encoding.UTF8.GetString(Convert.FromBase64String(My.Settings.DataUrl)))
                    Dim jsonArray As JArray
                    ' JArray.Parse throws when the top-level JSON value is not an array.
                    jsonArray = JArray.Parse(json)


                    'listing json
                    For Each row As JToken In jsonArray
                        ' Each path is a dotted SelectToken path, and an absent path yields
                        ' Nothing, which goes into the cell instead of raising an error.
                        Dim WILAYAH As String = row.SelectToken(Encoding.UTF8.GetString(Convert.FromBase64String("YXR0cmlidXRlcy5Qcm92aW5zaV9JbmRvbmVzaWE=")))
                        Dim AKTIF As String = row.SelectToken(Encoding.UTF8.GetString(Convert.FromBase64String("YXR0cmlidXRlcy5LYXNfQWt0aWY=")))
                        Dim DIRAWAT As String = row.SelectToken(Encoding.UTF8.GetString(Convert.FromBase64String("YXR0cmlidXRlcy5LYXNfRGlyYXdhdA==")))
                        Dim SEMBUH As String = row.SelectToken(Encoding.UTF8.GetString(Convert.FromBase64String("YXR0cmlidXRlcy5LYXNfU2VtYnVo")))
                        Dim MENINGGAL As String = row.SelectToken(Encoding.UTF8.GetString(Convert.FromBase64String("YXR0cmlidXRlcy5LYXNfTWVuaW5nZ2Fs")))
                        Dim AKUMULASI_DIRAWAT As String = row.SelectToken(Encoding.UTF8.GetString(Convert.FromBase64String("YXR0cmlidXRlcy5BY3VtbGF0aXZlX2RpcmF3YXQ=")))
                        Dim AKUMULASI_SEMBUH As String = row.SelectToken(Encoding.UTF8.GetString(Convert.FromBase64String("YXR0cmlidXRlcy5BY3VtbGF0aXZlX3NlbWJ1aA==")))
                        Dim AKUMULASI_MENINGGAL As String = row.SelectToken(Encoding.UTF8.GetString(Convert.FromBase64String("YXR0cmlidXRlcy5BY3VtbGF0aXZlX21lbmluZ2dhbA==")))

                        ' Rows.Add fills cells by position, so the first value lands in the first
                        ' column added above, the second in the second, and so on.
                        dt.Rows.Add(WILAYAH, AKTIF, DIRAWAT, SEMBUH, MENINGGAL, AKUMULASI_DIRAWAT, AKUMULASI_SEMBUH, AKUMULASI_MENINGGAL)

                    Next

                End Using
            End If
            'end cek koneksi
            Return dt

        End Using

    End Function


End Class
End Namespace
