' Calls the library as another program would and prints the table it returns.
Module Program

    Sub Main()
        Dim table = New KawalCoronaAPI.kawalcorona().Globaldata()
        Console.WriteLine(String.Join(vbTab, table.Columns.Cast(Of DataColumn)()))
        For Each row As DataRow In table.Rows
            Console.WriteLine(String.Join(vbTab, row.ItemArray))
        Next
    End Sub

End Module
