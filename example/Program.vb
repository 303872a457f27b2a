''' <summary>
''' Migrates the database that SERVICES_CONNECTION_STRING names, then makes a few UtilitiesService calls.
''' </summary>
Module Program

    ''' <summary>
    ''' The pending count is read before PerformDatabaseMigrations and the ran count after it, so
    ''' the two printed numbers frame the migration step.
    ''' </summary>
    Sub Main()
        Dim utilities As New UtilitiesService()

        Console.WriteLine($"Pending migrations: {utilities.GetPendingMigrationsCount()}")
        utilities.PerformDatabaseMigrations()
        Console.WriteLine($"Migrations ran: {utilities.GetNumberOfMigrationsRan()}")

        utilities.SetOption(New OptionCriteria With {.OptionKey = "assessor_tab_label", .OptionValue = "Parcel"})
        Console.WriteLine($"assessor_tab_label = {utilities.GetGlobalOption("assessor_tab_label")}")

        Dim texas = utilities.GetStateEntity(New StateCriteria With {.StateAbbreviation = "TX"})
        Console.WriteLine($"State {texas.StateId}: {texas.StateName}")

        ' The page-range text "1-3,5" with a limit of 10 is turned into a page list, which is
        ' passed back to GetPageRangeDisplayString so both forms print side by side.
        Dim pages = utilities.InterpretPageRange("1-3,5", 10)
        Console.WriteLine($"Pages {String.Join(" ", pages)} display as {utilities.GetPageRangeDisplayString(pages)}")
    End Sub

End Module
